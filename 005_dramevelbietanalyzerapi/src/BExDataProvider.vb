Imports dramevel.bi.et.analyzer.api.variables
Imports dramevel.bi.et.Communication

''' <summary>
''' A data provider of a workbook: a query, query view or InfoProvider assigned to it, its request
''' (navigation) and its result. The result is computed when it is read after a change.
''' </summary>
Public Class BExDataProvider

    Public Enum BExAssignmentType
        None = 0
        Query = 1
        View = 2
        InfoProvider = 3
    End Enum

    Public Event DataChanged()

    Private pApplication As BExApplication
    Private pName As String
    Private pRequest As BExRequest
    Private pResult As BExResult
    Private pDirty As Boolean = True
    Private pOnline As Boolean
    Private pQuery As String = ""
    Private pInfoCube As String = ""
    Private pInfoCubeText As String = ""
    Private pView As String = ""
    Private pViewText As String = ""
    Private pGenUniId As String = ""
    Private pQueryDescription As BExOpenSaveServices.OSObjectInformation
    Private pPosition As Integer
    Private pCellLimit As String = ""
    Private pProvideResultOffline As Boolean
    Private pReferenceQueryView As Boolean = True
    Private pChangeLog As BExChangeLog
    ''' <summary>The navigation of the result shown last, and those shown before it (for Back).</summary>
    Private pShownNavigation As Xml.XmlElement
    Private pBackSteps As New Stack(Of Xml.XmlElement)

    Friend Sub New(ByVal iApplication As BExApplication, ByVal iName As String)
        pApplication = iApplication
        pName = iName
        pRequest = New BExRequest(Me)
        pChangeLog = New BExChangeLog(Me)
    End Sub

#Region "Identity and settings"
    Public ReadOnly Property Application As BExApplication
        Get
            Return pApplication
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return pName
        End Get
    End Property

    Public Property Position As Integer
        Get
            Return pPosition
        End Get
        Set(ByVal value As Integer)
            pPosition = value
        End Set
    End Property

    Public ReadOnly Property Request As BExRequest
        Get
            Return pRequest
        End Get
    End Property

    Public ReadOnly Property ChangeLog As BExChangeLog
        Get
            Return pChangeLog
        End Get
    End Property

    Public ReadOnly Property VariableContainer As BExVariables
        Get
            Return pApplication.VariableContainer
        End Get
    End Property

    ''' <summary>True once the assignment was read from the backend in this session (a server state exists).</summary>
    Public ReadOnly Property Online As Boolean
        Get
            Return pOnline
        End Get
    End Property

    Public ReadOnly Property IsAssigned As Boolean
        Get
            Return pQuery <> "" OrElse pView <> "" OrElse pInfoCube <> ""
        End Get
    End Property

    Public ReadOnly Property AssignmentType As BExAssignmentType
        Get
            If pView <> "" Then Return BExAssignmentType.View
            If pQuery <> "" Then Return BExAssignmentType.Query
            If pInfoCube <> "" Then Return BExAssignmentType.InfoProvider
            Return BExAssignmentType.None
        End Get
    End Property

    Public ReadOnly Property Query As String
        Get
            Return pQuery
        End Get
    End Property

    Public ReadOnly Property InfoCube As String
        Get
            Return If(pRequest.InfoCube <> "", pRequest.InfoCube, pInfoCube)
        End Get
    End Property

    ''' <summary>The InfoProvider's text: read from the backend, or (before that) as the workbook stored it.</summary>
    Public Property InfoCubeText As String
        Get
            Return If(pRequest.InfoCubeText <> "", pRequest.InfoCubeText, pInfoCubeText)
        End Get
        Friend Set(ByVal value As String)
            pInfoCubeText = value
        End Set
    End Property

    Public ReadOnly Property View As String
        Get
            Return pView
        End Get
    End Property

    Public Property ViewText As String
        Get
            Return pViewText
        End Get
        Set(ByVal value As String)
            pViewText = value
        End Set
    End Property

    ''' <summary>The query's global unique id (GENUNIID in its definition).</summary>
    Public ReadOnly Property GenUniId As String
        Get
            If pGenUniId = "" AndAlso pRequest.Definition IsNot Nothing Then Return pRequest.Definition.GetAttribute("GENUNIID")
            Return pGenUniId
        End Get
    End Property

    ''' <summary>The object description the assignment was made with (from the open dialog), else one of the assignment.</summary>
    Public ReadOnly Property QueryDescription As BExOpenSaveServices.OSObjectInformation
        Get
            Return If(pQueryDescription, BExOpenSaveServices.OSObjectInformation.Assigned(Me))
        End Get
    End Property

    Public ReadOnly Property CellLimit As String
        Get
            Return pCellLimit
        End Get
    End Property

    Public Sub SetCellLimit(ByVal iCellLimit As String)
        pCellLimit = iCellLimit
        Invalidate()
    End Sub

    ''' <summary>Whether the result is kept in the workbook, so that it can be shown without a connection.</summary>
    Public ReadOnly Property ProvideResultOffline As Boolean
        Get
            Return pProvideResultOffline
        End Get
    End Property

    Public Sub SetProvideResultOffline(ByVal iProvideResultOffline As Boolean)
        pProvideResultOffline = iProvideResultOffline
    End Sub

    ''' <summary>Whether the data provider keeps referring to its query view (else the view's navigation is copied once).</summary>
    Public ReadOnly Property ReferenceQueryView As Boolean
        Get
            Return pReferenceQueryView
        End Get
    End Property

    Public Sub SetReferenceQueryView(ByVal iReferenceQueryView As Boolean)
        pReferenceQueryView = iReferenceQueryView
    End Sub

    Public ReadOnly Property ConditionsPossible As Boolean
        Get
            Return pRequest.Definition IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property ExceptionsPossible As Boolean
        Get
            Return pRequest.Definition IsNot Nothing
        End Get
    End Property
#End Region

#Region "Assignment"
    ''' <summary>Assigns a query (or, with an empty query, an InfoProvider); the next Refresh reads it from the backend.</summary>
    Public Sub AssignQuery(ByVal iQuery As String, ByVal iInfoCube As String, ByVal iVariableValue As String, ByVal iGenUniId As String)
        pQuery = If(iQuery, "")
        pInfoCube = If(iInfoCube, "")
        pGenUniId = If(iGenUniId, "")
        pView = ""
        pViewText = ""
        pRequest = New BExRequest(Me)
        pRequest.pVariableValue = If(iVariableValue, "")
        pOnline = False
        Invalidate()
    End Sub

    ''' <summary>Assigns a saved query view; the next Refresh reads it with its query and applies the view's navigation.</summary>
    Public Sub AssignView(ByVal iView As String)
        pQuery = ""
        pInfoCube = ""
        pGenUniId = ""
        pView = iView
        pRequest = New BExRequest(Me)
        pOnline = False
        Invalidate()
    End Sub

    ''' <summary>Reads the assigned view (BICS view definition) and its query; a navigation read from the workbook wins over the view's.</summary>
    Private Sub LoadView()
        Dim lMaxMessageType As String = Nothing
        Dim lMessages As RSBOLAP_BICS_CONSUMER.BICS_PROV_MESSAGETable = Nothing
        Dim lDefinition As XmlDocument = CommunicationFactory.RSBOLAP_BICS_CONSUMER.BICS_GET_Serialized_Queryview(pView, "VIEW", lMaxMessageType, lMessages)
        If lDefinition Is Nothing OrElse lDefinition.DocumentElement Is Nothing Then Throw New BExRfcException("Query view " & pView & " not found")
        Dim lView As XmlElement = lDefinition.DocumentElement
        pQuery = lView.GetAttribute("QUERY")
        pInfoCube = lView.GetAttribute("INFOCUBE")
        pViewText = lView.GetAttribute("TEXT")
        Dim lFromWorkbook As Boolean = pRequest.HasPendingNavigation
        pRequest.Load(pQuery, pInfoCube)
        If Not lFromWorkbook Then pRequest.ReadNavigation(lView)
        pOnline = True
    End Sub

    ''' <summary>Replaces the assignment by the object chosen in the open dialog (query, view or InfoProvider).</summary>
    Public Sub ResetDataprovider(ByVal iQueryDescription As BExOpenSaveServices.OSObjectInformation, ByVal iCellLimit As Integer, ByVal iBits As String)
        pQueryDescription = iQueryDescription
        Dim lName As String = iQueryDescription.ObjTechName
        Select Case iQueryDescription.ObjType
            Case dramevel.bi.et.common.BExObjects.BExObjectType.QueryView
                AssignView(lName)
            Case dramevel.bi.et.common.BExObjects.BExObjectType.InfoProvider, dramevel.bi.et.common.BExObjects.BExObjectType.BExOBJTYPE_INFOCUBE
                AssignQuery("", lName, "", "")
            Case dramevel.bi.et.common.BExObjects.BExObjectType.ANY
                Unassign()
            Case Else
                AssignQuery(lName, "", "", "")
        End Select
        SetCellLimit(If(iCellLimit >= 0, CStr(iCellLimit), iBits))
    End Sub

    ''' <summary>Replaces the assignment by a query (or, with an empty query, an InfoProvider).</summary>
    Public Sub ResetDataprovider(ByVal iQuery As String, ByVal iInfoCube As String, ByVal iCellLimit As Integer, ByVal iBits As String)
        AssignQuery(iQuery, iInfoCube, "", "")
        SetCellLimit(If(iCellLimit >= 0, CStr(iCellLimit), iBits))
    End Sub

    Private Sub Unassign()
        pQuery = ""
        pInfoCube = ""
        pView = ""
        pViewText = ""
        pRequest = New BExRequest(Me)
        pOnline = False
        Invalidate()
    End Sub

    ''' <summary>
    ''' Saves the navigation as a query view on the backend. An existing view is replaced only with
    ''' iOverwrite; temporary views (for the web tools) are left out of the view lists.
    ''' </summary>
    Public Sub SaveView(ByVal iViewName As String, ByVal iText As String, ByVal iOverwrite As Boolean, ByVal iTemporary As Boolean)
        If Not pOnline Then Refresh() ' a data provider of a workbook not yet refreshed reads its query and navigation first
        Dim lView As XmlElement = pRequest.WriteNavigation()
        BExRequest.Backend("SAVE_VIEW", "VIEW", iViewName, "TEXT", iText, "QUERY", pRequest.Query, "INFOCUBE", InfoCube, _
                           "OVERWRITE", If(iOverwrite, "X", ""), "TEMPORARY", If(iTemporary, "X", ""), "DEFINITION", lView.OuterXml)
        If Not iTemporary Then
            pView = iViewName
            pViewText = iText
        End If
    End Sub

    ''' <summary>A new data provider of the same application with this one's assignment and navigation.</summary>
    Public Function CreateCopy(ByVal iName As String, ByVal iOnline As Boolean) As BExDataProvider
        Dim lCopy As BExDataProvider = pApplication.DataProviders.Add(iName)
        lCopy.pQuery = pQuery
        lCopy.pInfoCube = pInfoCube
        lCopy.pInfoCubeText = InfoCubeText
        lCopy.pView = pView
        lCopy.pViewText = pViewText
        lCopy.pGenUniId = pGenUniId
        lCopy.pCellLimit = pCellLimit
        lCopy.pProvideResultOffline = pProvideResultOffline
        lCopy.pReferenceQueryView = pReferenceQueryView
        Dim lNavigation As New BExDeSer_Request
        pRequest.Serialize(lNavigation)
        lCopy.pRequest.Deserialize(lNavigation)
        If iOnline Then lCopy.Refresh()
        Return lCopy
    End Function
#End Region

#Region "Result"
    ''' <summary>Reads the fact rows again (the query itself on first use) and recomputes the result.</summary>
    Public Sub Refresh()
        If Not IsAssigned OrElse Not CommunicationFactory.Connected Then Return
        If pOnline Then
            pRequest.ReadFacts()
        ElseIf pQuery = "" AndAlso pInfoCube = "" Then
            LoadView()
        Else
            Dim lNavigation As XmlElement = If(pRequest.Dimensions.Count > 0, pRequest.WriteNavigation(), Nothing)
            pRequest.Load(pQuery, pInfoCube)
            If lNavigation IsNot Nothing Then pRequest.ReadNavigation(lNavigation)
            pOnline = True
        End If
        Invalidate()
    End Sub

    ''' <summary>One navigation step back: the navigation of the result shown before the current one.</summary>
    Public Sub Back()
        If pBackSteps.Count = 0 Then Return
        pShownNavigation = pBackSteps.Pop()
        pRequest.ReadNavigation(pShownNavigation)
        Invalidate()
    End Sub

    Public Sub RetrieveResultSet()
        Invalidate()
        Dim lResult As BExResult = Result
    End Sub

    Friend Sub Invalidate()
        pDirty = True
        RaiseEvent DataChanged()
    End Sub

    Public ReadOnly Property Result As BExResult
        Get
            If pDirty OrElse pResult Is Nothing Then
                pDirty = False
                If pRequest.Dimensions.Count > 0 Then
                    Dim lNavigation As Xml.XmlElement = pRequest.WriteNavigation()
                    If pShownNavigation IsNot Nothing AndAlso pShownNavigation.OuterXml <> lNavigation.OuterXml Then pBackSteps.Push(pShownNavigation)
                    pShownNavigation = lNavigation
                End If
                pResult = New BExResult(pRequest)
            End If
            Return pResult
        End Get
    End Property

    ''' <summary>The value of the data cell of two structure members (the column one first).</summary>
    Public Function GetCellDataFromXY(ByVal iMember1 As String, ByVal iMember2 As String) As Object
        Dim lPoint As Point = Result.Grid.FindCell(iMember1, iMember2)
        If lPoint.X < 0 Then Return ""
        Return Result.Grid.Data(lPoint.X, lPoint.Y)
    End Function

    ''' <summary>Whether the data cell of two structure members takes input.</summary>
    Public Function GetCellDataFromXYPlanning(ByVal iMember1 As String, ByVal iMember2 As String) As Boolean
        Dim lPoint As Point = Result.Grid.FindCell(iMember1, iMember2)
        Return lPoint.X >= 0 AndAlso Result.Grid.Inputable(lPoint.X, lPoint.Y)
    End Function

    ''' <summary>Comments (documents) on data cells as XML entries X, Y, COMMENT, HEADER; the backend keeps none.</summary>
    Public ReadOnly Property GetCellComments As String
        Get
            Return "<COMMENTS><CELLS><LIST/></CELLS></COMMENTS>"
        End Get
    End Property

    ''' <summary>Collects the properties of the application's items that show this data provider.</summary>
    Public Sub CollectItemProperties(ByRef eProperties As BExParameter)
        eProperties = New BExParameter
        For Each lItem As BExItem In pApplication.Items
            If lItem.DataProvider Is Me Then lItem.OnCollectProperties(eProperties, Me)
        Next
    End Sub
#End Region

End Class
