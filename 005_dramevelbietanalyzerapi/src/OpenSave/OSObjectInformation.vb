Imports dramevel.bi.et.common
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.Communication.RSOBJS_RFC_INTERFACE

Namespace Global.dramevel.bi.et.BExOpenSaveServices

    ''' <summary>
    ''' An object of the backend's object tree: its type, technical name, text and key (a query's GENUNIID,
    ''' a workbook's id, else the technical name) and, for queries and views, its InfoProvider (Attribute*).
    ''' </summary>
    Public Class OSObjectInformation

        Private pObjKey As String = ""
        Private pSubObjType As BExObjects.BExObjectType
        Friend pTypeCode As String = ""

        Public Property ObjTechName As String = ""
        Public Property ObjText As String = ""
        Public Property ObjType As BExObjects.BExObjectType
        Public Property AttributeKey As String = ""
        Public Property AttributeText As String = ""

        Public Sub New()
        End Sub

        Friend Sub New(ByVal iNode As RSOBJS_S_NODES_RFC)
            pTypeCode = iNode.OBJTYPE
            pObjKey = iNode.OBJKEY
            ObjTechName = iNode.TECHNAME
            ObjText = iNode.TEXT
            ObjType = ObjectType(iNode.OBJTYPE)
            pSubObjType = If(iNode.SUBOBJTYPE = "INFOCUBE", BExObjects.BExObjectType.BExOBJTYPE_INFOCUBE, BExObjects.BExObjectType.ANY)
            AttributeKey = If(iNode.ATTRKEY, "")
            AttributeText = If(iNode.ATTRTEXT, "")
        End Sub

        ''' <summary>The description of what a data provider is assigned to (none: type ANY).</summary>
        Friend Shared Function Assigned(ByVal iDataProvider As BExDataProvider) As OSObjectInformation
            Dim lInfo As New OSObjectInformation With {.AttributeKey = iDataProvider.InfoCube, .AttributeText = iDataProvider.InfoCubeText}
            Select Case iDataProvider.AssignmentType
                Case BExDataProvider.BExAssignmentType.View
                    lInfo.ObjType = BExObjects.BExObjectType.QueryView
                    lInfo.ObjTechName = iDataProvider.View
                    lInfo.ObjText = iDataProvider.ViewText
                Case BExDataProvider.BExAssignmentType.Query
                    lInfo.ObjType = BExObjects.BExObjectType.Query
                    lInfo.ObjTechName = iDataProvider.Query
                    lInfo.ObjText = iDataProvider.Request.Properties.QueryDescription
                    lInfo.pObjKey = iDataProvider.GenUniId
                Case BExDataProvider.BExAssignmentType.InfoProvider
                    lInfo.ObjType = BExObjects.BExObjectType.InfoProvider
                    lInfo.ObjTechName = iDataProvider.InfoCube
                    lInfo.ObjText = iDataProvider.InfoCubeText
                    lInfo.pSubObjType = BExObjects.BExObjectType.BExOBJTYPE_INFOCUBE
            End Select
            If lInfo.pObjKey = "" Then lInfo.pObjKey = lInfo.ObjTechName
            Return lInfo
        End Function

        Public ReadOnly Property ObjKey As String
            Get
                Return pObjKey
            End Get
        End Property

        Public ReadOnly Property SubObjType As BExObjects.BExObjectType
            Get
                Return pSubObjType
            End Get
        End Property

        ''' <summary>The object type of a tree node's type code.</summary>
        Friend Shared Function ObjectType(ByVal iCode As String) As BExObjects.BExObjectType
            Select Case iCode
                Case "QUERY" : Return BExObjects.BExObjectType.Query
                Case "VIEW" : Return BExObjects.BExObjectType.QueryView
                Case "INFOPROVIDER" : Return BExObjects.BExObjectType.InfoProvider
                Case "WORKBOOK" : Return BExObjects.BExObjectType.WorkBook
                Case Else : Return BExObjects.BExObjectType.ANY
            End Select
        End Function

        ''' <summary>The tree's type codes that an open dialog for the object type lists.</summary>
        Friend Shared Function TypeCodes(ByVal iType As BExObjects.BExObjectType) As String
            Select Case iType
                Case BExObjects.BExObjectType.Query : Return "QUERY;VIEW;INFOPROVIDER"
                Case BExObjects.BExObjectType.QueryView : Return "VIEW"
                Case BExObjects.BExObjectType.InfoProvider, BExObjects.BExObjectType.Dataprovider : Return "INFOPROVIDER"
                Case BExObjects.BExObjectType.WorkBook : Return "WORKBOOK"
                Case Else : Return iType.ToString.ToUpperInvariant
            End Select
        End Function

    End Class

End Namespace
