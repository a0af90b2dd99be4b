Imports System.Windows.Forms
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.Communication.RSOBJS_RFC_INTERFACE
Imports dramevel.bi.et.analyzer.api

Namespace Global.dramevel.bi.et.BExOpenSaveServices

    ''' <summary>
    ''' The open and save services on the backend's object tree, through 003's RSOBJS_* calls: the nodes of a
    ''' folder, a search, the check of a name, and the references in the roles, favourites and history. An object
    ''' the user opens goes into the history; one the user saves into the folder the save dialog shows.
    ''' </summary>
    Friend Class OSServicesProvider
        Implements IOSServicesProvider

        ''' <summary>The backend's names of the folder views, in the order of OSFolderView.</summary>
        Friend Shared ReadOnly FolderViews As String() = {"HISTORY", "FAVORITES", "ROLES", "INFOAREAS"}

        Public Property B4HANA As Boolean Implements IOSServicesProvider.B4HANA

        ''' <summary>Runs an RSOBJS call; a failed call ends as BExConnectionLostException (Check: one that returns a non-zero code).</summary>
        Private Shared Sub Run(ByVal iCall As Action)
            Try
                iCall()
            Catch ex As Exception When TypeOf ex Is BExRfcException OrElse TypeOf ex Is BExRfcRuntimeException
                Throw New BExApplication.BExConnectionLostException(ex, Nothing)
            End Try
        End Sub

        Private Shared Function Converted(ByVal iMessages As BICS_PROV_T_MESSAGE) As RSR_XLS_RFC.BICS_PROV_T_MESSAGE
            Dim lMessages As New RSR_XLS_RFC.BICS_PROV_T_MESSAGE
            If iMessages IsNot Nothing Then
                For Each lMessage As RSR_XLS_RFC.BICS_PROV_MESSAGE In iMessages
                    lMessages.Add(lMessage)
                Next
            End If
            Return lMessages
        End Function

        Private Shared Sub Check(ByVal iMessages As BICS_PROV_T_MESSAGE, ByVal iSubRc As Integer)
            If iSubRc = 0 Then Return
            Dim lMessages As RSR_XLS_RFC.BICS_PROV_T_MESSAGE = Converted(iMessages)
            Throw New BExApplication.BExConnectionLostException(New BExRfcException(If(lMessages.Count > 0, lMessages(0).Text, "RSOBJS " & iSubRc)), lMessages)
        End Sub

        Public ReadOnly Property UserHasAssignedPFCGRoles As Boolean Implements IOSServicesProvider.UserHasAssignedPFCGRoles
            Get
                Dim lParams As New RSOBJS_S_INIT_PARAMS_RFC With {.OBJTYPES = "ROLE"}
                Dim lValues As RSOBJS_S_INIT_VALUES_RFC = Nothing
                Dim lMessages As BICS_PROV_T_MESSAGE = Nothing
                Dim lSubRc As Integer
                Run(Sub() CommunicationFactory.RSOBJS_RFC_INTERFACE.RSOBJS_INIT(lParams, lValues, Nothing, Nothing, lMessages, lSubRc, B4HANA))
                Check(lMessages, lSubRc)
                Return lValues.USER_HAS_ROLES = "X"
            End Get
        End Property

        ''' <summary>
        ''' The nodes of a folder of a folder view (iNodeId "": the view's top level) that are of the types (codes
        ''' separated by ;) or lead to one; with iSearch the objects of the types whose technical name or text holds it.
        ''' </summary>
        Friend Function Nodes(ByVal iTypes As String, ByVal iView As String, ByVal iNodeId As String, Optional ByVal iSearch As String = Nothing) As List(Of RSOBJS_S_NODES_RFC)
            Dim lParams As New RSOBJS_S_INPUT_PARAMS With {.OBJTYPES = iTypes, .VIEW = iView, .NODEID = iNodeId}
            Dim lSearch As New RSOBJS_S_SEARCH_PARAMS With {.SEARCH_STRING = iSearch}
            Dim lNodes As RSOBJS_T_NODES_RFC = Nothing
            Dim lMessages As BICS_PROV_T_MESSAGE = Nothing
            Dim lSubRc As Integer
            If iSearch Is Nothing Then
                Run(Sub() CommunicationFactory.RSOBJS_RFC_INTERFACE.RSOBJS_GET_NODES(lParams, lSearch, Nothing, lNodes, Nothing, lMessages, lSubRc))
            Else
                Run(Sub() CommunicationFactory.RSOBJS_RFC_INTERFACE.RSOBJS_GET_NODES_X(lParams, lSearch, Nothing, lNodes, Nothing, lMessages, lSubRc))
            End If
            Check(lMessages, lSubRc)
            Return lNodes.Cast(Of RSOBJS_S_NODES_RFC).ToList
        End Function

        ''' <summary>Whether an object of the type has the technical name.</summary>
        Friend Function Exists(ByVal iType As String, ByVal iTechName As String) As Boolean
            Dim lParams As New RSOBJS_S_CHECK_RFC With {.OBJTYPE = iType, .TECHNAME = iTechName}
            Dim lResult As RSOBJS_S_CHECK_RESULT_RFC = Nothing
            Dim lMessages As BICS_PROV_T_MESSAGE = Nothing
            Dim lSubRc As Integer
            Run(Sub() CommunicationFactory.RSOBJS_RFC_INTERFACE.RSOBJS_CHECK(lParams, lResult, Nothing, lMessages, lSubRc))
            Check(lMessages, lSubRc)
            Return lResult.EXISTS = "X"
        End Function

        ''' <summary>Puts a reference to the object into a folder (iView ROLES: the role iFolder; FAVORITES, HISTORY); the backend's messages, if any.</summary>
        Friend Function AddRef(ByVal iView As String, ByVal iFolder As String, ByVal iType As String, ByVal iKey As String) As BExMessages
            Dim lParams As New RSOBJS_S_ALTER_NODE_REFS_RFC With {.ACTION = "ADD", .VIEW = iView, .FOLDER = iFolder, .OBJTYPE = iType, .OBJKEY = iKey}
            Dim lMessages As BICS_PROV_T_MESSAGE = Nothing
            Dim lSubRc As Integer
            Run(Sub() CommunicationFactory.RSOBJS_RFC_INTERFACE.RSOBJS_ALTER_NODE_REFS(lParams, Nothing, Nothing, Nothing, Nothing, lMessages, lSubRc))
            Return If(lMessages Is Nothing OrElse lMessages.Count = 0, Nothing, New BExMessages(Converted(lMessages)))
        End Function

        ''' <summary>Shows the open dialog for objects of the types (codes separated by ;); the object chosen goes into the history.</summary>
        Friend Function Open(ByVal iTypes As String, ByVal iTitle As String, ByVal iView As OSFolderView) As OSOpenResult
            Using lDialog As New OSDialog(Me, iTypes, iTitle, iView, False, "")
                If lDialog.ShowDialog() <> DialogResult.OK Then Return Nothing
                Dim lInfo As New OSObjectInformation(lDialog.Selected)
                If lInfo.pTypeCode <> "ROLE" Then AddRef("HISTORY", "", lInfo.pTypeCode, lInfo.ObjKey)
                Return New OSOpenResult(lInfo)
            End Using
        End Function

        ''' <summary>
        ''' Shows the save dialog for an object of the type; iSave saves it (key, text, overwrite, role) and tells
        ''' whether it did. The saved object then goes into the folder the dialog shows; its text is returned in eText.
        ''' </summary>
        Friend Function Save(ByVal iType As String, ByVal iTitle As String, ByVal iName As String, ByVal iSave As Func(Of String, String, Boolean, String, Boolean), ByRef eText As String) As BExMessages
            Using lDialog As New OSDialog(Me, iType, iTitle, OSFolderView.eFavorites, True, iName)
                If lDialog.ShowDialog() <> DialogResult.OK OrElse Not iSave(lDialog.SaveKey, lDialog.SaveText, lDialog.Overwrite, lDialog.Role) Then Return Nothing
                eText = lDialog.SaveText
                If lDialog.FolderView = "" Then Return Nothing
                Return AddRef(lDialog.FolderView, lDialog.Role, iType, lDialog.SaveKey)
            End Using
        End Function

        Public Function OpenObject(ByVal iObjectType As BExObjects.BExObjectType, ByVal iOwner As Object, ByVal iObjectInformation As Object, ByVal iTitle As String, ByVal iFilter As Object) As OSOpenResult Implements IOSServicesProvider.OpenObject
            Return Open(OSObjectInformation.TypeCodes(iObjectType), If(iTitle <> "", iTitle, "Open"), OSFolderView.eHistory)
        End Function

        Public Sub CreateObjectRefInFolder(ByVal iObjectType As BExObjects.BExObjectType, ByVal iObjectKey As String, ByVal iText As String, ByVal iFolderView As OSFolderView, ByVal iOwner As Object, ByVal iFolder As String, ByRef eMessages As Object) Implements IOSServicesProvider.CreateObjectRefInFolder
            Dim lFolder As String = iFolder
            If iFolderView = OSFolderView.eQueryRole AndAlso lFolder = "" Then
                Dim lRole As OSOpenResult = Open("ROLE", "Assign to Role", OSFolderView.eQueryRole)
                If lRole Is Nothing Then Return
                lFolder = lRole.SelectedObjectInfo.ObjTechName
            End If
            eMessages = AddRef(FolderViews(iFolderView), lFolder, OSObjectInformation.TypeCodes(iObjectType).Split(";"c)(0), iObjectKey)
        End Sub

    End Class

End Namespace
