Imports System.Windows.Forms
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication.RSOBJS_RFC_INTERFACE
Imports dramevel.bi.et.analyzer.api

Namespace Global.dramevel.bi.et.BExOpenSaveServices

    ''' <summary>
    ''' The open and save dialog on the backend's object tree: a folder view (History, Favorites, Roles, InfoAreas)
    ''' lists the nodes of its current folder; Expand (or a double click) enters a folder, Up leaves it. To open,
    ''' the user picks an object, types its technical name or searches; to save, the user types a description (a
    ''' view also its technical name), and the object goes into the folder shown (the favourites or a role).
    ''' </summary>
    Friend Class OSDialog
        Inherits Form

        ''' <summary>
        ''' The provider supplies every listing (Nodes) and the existence check used when saving a
        ''' view.
        ''' </summary>
        Private ReadOnly pProvider As OSServicesProvider
        ''' <summary>
        ''' These are the requested object types, split at ";". The first type alone decides the
        ''' mode (WORKBOOK, ROLE or any other type). IsAsked tests a node against all of them, and
        ''' each Nodes call joins them again with ";".
        ''' </summary>
        Private ReadOnly pTypes As String()
        Private ReadOnly pSave As Boolean
        ''' <summary>
        ''' This holds the provider's folder view names in the same order as cmbView's items, so
        ''' cmbView.SelectedIndex indexes both lists.
        ''' </summary>
        Private ReadOnly pViews As New List(Of String)
        ''' <summary>
        ''' These are the folders left by entering a folder or searching. Up pops the last one, and
        ''' changing the view clears them.
        ''' </summary>
        Private ReadOnly pParents As New Stack(Of String)
        ''' <summary>
        ''' This is the id of the folder last browsed, "" for the root of the view. A role folder
        ''' starts with "ROLE:", which Saved relies on.
        ''' </summary>
        Private pFolder As String = ""
        ''' <summary>
        ''' The nodes are kept in the same order as the items of lstObjects, so a list index is also
        ''' an index into this list.
        ''' </summary>
        Private pNodes As New List(Of RSOBJS_S_NODES_RFC)

        ''' <summary>Open: the object chosen. Save: the object's key (a new workbook's new id), text and folder.</summary>
        Friend Selected As RSOBJS_S_NODES_RFC
        ''' <summary>
        ''' The caller reads these after DialogResult OK; they are set by Saved.
        ''' </summary>
        Friend SaveKey As String = ""
        Friend SaveText As String = ""
        Friend FolderView As String = ""
        Friend Role As String = ""
        Friend Overwrite As Boolean

        Private WithEvents cmbView As New ComboBox With {.Name = "cmbView", .DropDownStyle = ComboBoxStyle.DropDownList}
        Private WithEvents btnUp As New Button With {.Name = "btnUp", .Text = "Up"}
        Private WithEvents btnExpand As New Button With {.Name = "btnExpand", .Text = "Expand"}
        Private WithEvents lstObjects As New ListBox With {.Name = "lstObjects", .Height = 200}
        Private ReadOnly txtSearch As New TextBox With {.Name = "txtSearch"}
        Private WithEvents btnSearch As New Button With {.Name = "btnSearch", .Text = "Search"}
        Private ReadOnly txtDescription As New TextBox With {.Name = "txtDescription"}
        Private ReadOnly txtTechName As New TextBox With {.Name = "txtTechName"}
        Private ReadOnly chkOverwrite As New CheckBox With {.Name = "chkOverwrite", .Text = "Overwrite"}
        Private ReadOnly lblMessage As New Label With {.Name = "lblMessage", .AutoSize = False}
        Private WithEvents btnOk As New Button With {.Name = "btnOk"}
        Private ReadOnly btnCancel As New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel}

        ''' <summary>
        ''' iTypes is one or more types joined by ";". iName fills the description for a workbook
        ''' and the technical name for any other type.
        ''' </summary>
        Friend Sub New(ByVal iProvider As OSServicesProvider, ByVal iTypes As String, ByVal iTitle As String, ByVal iView As OSFolderView, ByVal iSave As Boolean, ByVal iName As String)
            pProvider = iProvider
            pTypes = iTypes.Split(";"c)
            pSave = iSave
            Name = "OSDialog"
            Text = iTitle
            FormBorderStyle = FormBorderStyle.FixedDialog
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterScreen
            ClientSize = New Size(420, 400)
            Place(Me, cmbView, 10, 10, 200)
            Place(Me, btnUp, 220, 9, 60)
            Place(Me, btnExpand, 290, 9, 70)
            Place(Me, lstObjects, 10, 40, 400)
            If iSave Then
                Place(Me, txtDescription, 110, 250, 300, "Description")
                ' A workbook gets no technical name box, because Saved takes its key from an
                ' existing workbook or a new GUID.
                If pTypes(0) <> "WORKBOOK" Then Place(Me, txtTechName, 110, 280, 300, "Technical Name")
                Place(Me, chkOverwrite, 110, 310, 200)
                If pTypes(0) = "WORKBOOK" Then txtDescription.Text = iName Else txtTechName.Text = iName
            Else
                Place(Me, txtSearch, 110, 250, 220, "Search")
                Place(Me, btnSearch, 340, 249, 70)
                Place(Me, txtTechName, 110, 280, 300, "Technical Name")
            End If
            Place(Me, lblMessage, 10, 340, 400)
            btnOk.Text = If(iSave, "Save", "Open")
            Place(Me, btnOk, 250, 370, 75)
            Place(Me, btnCancel, 335, 370, 75)
            AcceptButton = btnOk
            CancelButton = btnCancel
            Dim lViews As New List(Of OSFolderView)
            ' The views offered depend on the mode. Opening a type other than ROLE or WORKBOOK
            ' offers History, Favorites, Roles and InfoAreas. Saving a workbook offers Favorites
            ' and Roles. A ROLE type offers only Roles.
            If Not iSave AndAlso pTypes(0) <> "ROLE" Then lViews.Add(OSFolderView.eHistory)
            If pTypes(0) <> "ROLE" Then lViews.Add(OSFolderView.eFavorites)
            lViews.Add(OSFolderView.eQueryRole)
            If Not iSave AndAlso pTypes(0) <> "ROLE" AndAlso pTypes(0) <> "WORKBOOK" Then lViews.Add(OSFolderView.eInfoArea)
            For Each lView As OSFolderView In lViews
                pViews.Add(OSServicesProvider.FolderViews(lView))
                ' The caption array is indexed by the view's numeric value, so the four views must
                ' map to 0 through 3 in this order.
                cmbView.Items.Add({"History", "Favorites", "Roles", "InfoAreas"}(lView))
            Next
            ' A view that is not offered gives an IndexOf of -1, and Math.Max then picks the first
            ' view. Setting SelectedIndex raises SelectedIndexChanged, so the first listing is
            ' already loaded here, inside the constructor.
            cmbView.SelectedIndex = Math.Max(0, lViews.IndexOf(iView))
        End Sub

        ''' <summary>Puts a control on a form; a label (at iLabelX) names it, also for screen readers.</summary>
        Friend Shared Sub Place(ByVal iForm As Form, ByVal iControl As Control, ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, Optional ByVal iLabel As String = Nothing, Optional ByVal iLabelX As Integer = 10)
            If iLabel IsNot Nothing Then
                ' The label sits 3 pixels lower so that its text lines up with the control's text.
                iForm.Controls.Add(New Label With {.Text = iLabel, .Location = New Point(iLabelX, iY + 3), .AutoSize = True})
                iControl.AccessibleName = iLabel
            End If
            iControl.Location = New Point(iX, iY)
            iControl.Width = iWidth
            iForm.Controls.Add(iControl)
        End Sub

        ''' <summary>Lists nodes ("text [technical name]"); a backend error shows in the message line.</summary>
        Private Sub List(ByVal iNodes As Func(Of List(Of RSOBJS_S_NODES_RFC)))
            ' Only a lost connection is caught here; any other exception goes on to the event
            ' handler that called List.
            Try
                pNodes = iNodes()
                lblMessage.Text = ""
            Catch ex As BExApplication.BExConnectionLostException
                ' On failure the nodes and the list are emptied together, so the index mapping
                ' between them still holds.
                pNodes = New List(Of RSOBJS_S_NODES_RFC)
                lblMessage.Text = ex.Message
            End Try
            lstObjects.Items.Clear()
            For Each lNode As RSOBJS_S_NODES_RFC In pNodes
                lstObjects.Items.Add(lNode.TEXT & " [" & lNode.TECHNAME & "]")
            Next
            ' Up is enabled only when there is a folder to return to.
            btnUp.Enabled = pParents.Count > 0
        End Sub

        Private Sub Browse(ByVal iFolder As String)
            pFolder = iFolder
            ' pFolder is updated before the listing, so it changes even when the backend call
            ' fails. The call is passed as a function so that List can catch its error.
            List(Function() pProvider.Nodes(String.Join(";", pTypes), pViews(cmbView.SelectedIndex), iFolder))
        End Sub

        Private ReadOnly Property Current As RSOBJS_S_NODES_RFC
            Get
                ' Returns Nothing when no row is selected.
                Return If(lstObjects.SelectedIndex < 0, Nothing, pNodes(lstObjects.SelectedIndex))
            End Get
        End Property

        Private Function IsAsked(ByVal iNode As RSOBJS_S_NODES_RFC) As Boolean
            ' A node is asked for when its OBJTYPE is one of the requested types. OK enters any
            ' other node instead of returning it.
            Return pTypes.Contains(iNode.OBJTYPE)
        End Function

        Private Sub EnterFolder(ByVal iNode As RSOBJS_S_NODES_RFC)
            ' The current folder is pushed before moving, so Up can return to it.
            pParents.Push(pFolder)
            Browse(iNode.NODEID)
        End Sub

        Private Sub cmbView_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbView.SelectedIndexChanged
            ' A new view starts at its root with an empty Up history.
            pParents.Clear()
            Browse("")
        End Sub

        Private Sub btnUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUp.Click
            If pParents.Count > 0 Then Browse(pParents.Pop)
        End Sub

        Private Sub btnExpand_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExpand.Click
            ' Expand acts only on a selected node whose FOLDER flag is "X".
            If Current IsNot Nothing AndAlso Current.FOLDER = "X" Then EnterFolder(Current)
        End Sub

        Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
            ' A search replaces the listing but keeps pFolder. Up then lists pFolder again, and a
            ' save after a search still uses that folder. The search passes no view and no folder,
            ' only the typed text.
            pParents.Push(pFolder)
            List(Function() pProvider.Nodes(String.Join(";", pTypes), "", "", txtSearch.Text))
        End Sub

        Private Sub lstObjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstObjects.SelectedIndexChanged
            If Current Is Nothing OrElse Not IsAsked(Current) Then Return
            ' Only nodes of a requested type fill the name boxes; selecting any other node keeps
            ' what was typed.
            txtTechName.Text = Current.TECHNAME
            If pSave Then txtDescription.Text = Current.TEXT
        End Sub

        Private Sub lstObjects_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstObjects.DoubleClick
            If Current Is Nothing Then Return
            ' A double click enters a folder; on any other node it acts like OK.
            If Current.FOLDER = "X" Then EnterFolder(Current) Else btnOk.PerformClick()
        End Sub

        Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
            Dim lNode As RSOBJS_S_NODES_RFC = Current
            ' A selected node of a type that was not requested is entered instead of closing the
            ' dialog, even when its FOLDER flag is not "X".
            If lNode IsNot Nothing AndAlso Not IsAsked(lNode) Then
                EnterFolder(lNode)
                Return
            End If
            Try
                If pSave Then
                    If Not Saved() Then Return
                Else
                    Dim lName As String = txtTechName.Text.Trim
                    ' A typed name that differs from the selection is looked up through a search.
                    ' The first node whose technical name matches, ignoring case, is taken, so
                    ' typing "abc" finds a node named "ABC".
                    If (lNode Is Nothing OrElse lNode.TECHNAME <> lName) AndAlso lName <> "" Then lNode = pProvider.Nodes(String.Join(";", pTypes), "", "", lName).FirstOrDefault(Function(n) String.Equals(n.TECHNAME, lName, StringComparison.OrdinalIgnoreCase))
                    If lNode Is Nothing Then
                        ' An empty name asks the user to choose an object; a name with no match is
                        ' quoted back in the message.
                        lblMessage.Text = If(lName = "", "Choose an object", "There is no object " & lName)
                        Return
                    End If
                    Selected = lNode
                End If
            Catch ex As BExApplication.BExConnectionLostException
                lblMessage.Text = ex.Message
                Return
            End Try
            ' The dialog closes only when every step succeeded. Each failure returns early,
            ' leaving the dialog open with its message shown.
            DialogResult = DialogResult.OK
        End Sub

        ''' <summary>Takes the save input: a workbook replaces the one of the folder with its description, a view the one of its name (Overwrite checked).</summary>
        Private Function Saved() As Boolean
            ' The description is always taken, even when saving a view, where it comes from a
            ' selected node or what the user typed.
            SaveText = txtDescription.Text.Trim
            If pTypes(0) = "WORKBOOK" Then
                If SaveText = "" Then
                    lblMessage.Text = "Enter a description"
                    Return False
                End If
                ' An existing workbook is found only among the nodes listed now, by its
                ' description, ignoring case. A match reuses its key; otherwise BExGUID.GetGuid25
                ' makes a new one.
                Dim lExisting As RSOBJS_S_NODES_RFC = pNodes.FirstOrDefault(Function(n) IsAsked(n) AndAlso String.Equals(n.TEXT, SaveText, StringComparison.OrdinalIgnoreCase))
                SaveKey = If(lExisting Is Nothing, BExGUID.GetGuid25, lExisting.OBJKEY)
                Overwrite = lExisting IsNot Nothing
            Else
                SaveKey = txtTechName.Text.Trim
                If SaveKey = "" Then
                    lblMessage.Text = "Enter a technical name"
                    Return False
                End If
                ' For any other type, the backend is asked whether an object with that type and
                ' technical name exists.
                Overwrite = pProvider.Exists(pTypes(0), SaveKey)
            End If
            ' Replacing an existing object needs Overwrite checked. The message names the
            ' description for a workbook and the technical name otherwise.
            If Overwrite AndAlso Not chkOverwrite.Checked Then
                lblMessage.Text = If(pTypes(0) = "WORKBOOK", SaveText, SaveKey) & " exists: check Overwrite to replace it"
                Return False
            End If
            Dim lView As String = pViews(cmbView.SelectedIndex)
            ' The Roles view outside any role folder gives an empty FolderView. Inside a role
            ' folder, Role is the id after the five characters "ROLE:", so "ROLE:ABC" gives "ABC".
            FolderView = If(lView = "ROLES" AndAlso Not pFolder.StartsWith("ROLE:"), "", lView)
            Role = If(pFolder.StartsWith("ROLE:"), pFolder.Substring(5), "")
            Return True
        End Function

    End Class

End Namespace
