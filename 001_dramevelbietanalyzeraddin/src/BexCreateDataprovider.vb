' Implements a modal dialog for creating a new data provider: a name, an optional assigned query,
' query view or InfoProvider, and options for reference view, offline results and a cell limit.
' CreateNewDataProvider proposes a free "DP_" name, builds the form, shows it and turns its
' DialogResult and Tag into a result. The form's state lives in pQueryDescription, which the
' assign and delete actions replace; SetProperties and SetTechnicalNames then redraw the controls
' from it. On OK, btnOkay_Click sends a SET_DATA_PROVIDER command to the application and stores
' the new name in Tag. A lost connection closes the form with Abort and the exception in Tag,
' which the caller rethrows.
Option Explicit On

Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.BExOpenSaveServices
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.Communication.BExURLServices
Imports System.ComponentModel

''' <summary>
''' Holds the dialog state for one provider name. Instances come only from CreateNewDataProvider,
''' because both constructors are private or Friend.
''' </summary>
Public Class BexCreateDataprovider

#Region "Class Constants"
    ''' <summary>
    ''' Prefix for proposed names, followed by a number: with three providers the first name tried
    ''' is "DP_4".
    ''' </summary>
    Private Const cDPPrefix As String = "DP_"
#End Region

#Region "class types"
    ''' <summary>
    ''' Raised by the Friend constructor when the requested name is already taken;
    ''' CreateNewDataProvider catches it and shows its localized message.
    ''' </summary>
    Private Class BExDataProviderAlreadyExists
        Inherits Exception
#Region "class members"
        Private pDPName As String
#End Region

#Region "constructors / destructors"
        Friend Sub New(ByVal iDPName As String)
            pDPName = iDPName
        End Sub
#End Region

#Region "properties"
        Public Overrides ReadOnly Property Message As String
            Get
                ' Builds the message from the stored provider name, so the user sees which name
                ' clashed.
                Return BExAddInTexts.DataProviderAlreadyExist(pDPName)
            End Get
        End Property
#End Region
    End Class
#End Region

#Region "class members"
    Private pApplication As BExApplication = Nothing
    Private pDataProviderName As String = Nothing
    Private pQueryChanged As Boolean = False
    ''' <summary>
    ''' The current assignment (object type, key, technical name, texts and InfoCube attribute).
    ''' Assign and delete replace the whole object rather than editing it, and every redraw reads
    ''' from it.
    ''' </summary>
    Private pQueryDescription As New OSObjectInformation
#End Region

#Region "constructors / destructors"
    Private Sub New()
        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' Init runs after the designer has created the controls, and before the Friend constructor
        ' calls SetProperties, so texts and layout are set before the first redraw.
        Init()
    End Sub
#End Region

#Region "methods"

    Friend Sub New(ByVal iApplication As BExApplication, _
                   ByVal iDataProviderName As String)
        Me.New()
        ' Rejects a name that already exists, before any state is stored, so a form is never bound
        ' to a provider that is already present.
        If iApplication.DataProviders(iDataProviderName) IsNot Nothing Then
            Throw New BExDataProviderAlreadyExists(iDataProviderName)
        End If
        pApplication = iApplication
        pDataProviderName = iDataProviderName
        SetProperties(pApplication, pDataProviderName)
    End Sub

    Friend Shared Function CreateNewDataProvider(ByVal iWindow As System.Windows.Forms.IWin32Window, _
                                                 ByVal iApplication As BExApplication, _
                                                 ByVal iDPName As String, _
                                                 ByRef iQueryDescription As OSObjectInformation) As BExDataProvider
        Dim lDPNumber As Integer
        Dim lDPName As String
        Dim iDataProviderDescription As BexCreateDataprovider
        Dim lResult As DialogResult
        Try
            While True
                lDPNumber += 1
                ' Numbering starts one past the current count and counts up until a name is free.
                ' Example: with providers DP_1..DP_3 and a user-made DP_4, the loop tries DP_4
                ' (taken), then DP_5 (free).
                lDPName = cDPPrefix & (iApplication.DataProviders.Count + lDPNumber)
                If iApplication.DataProviders.Item(lDPName) Is Nothing Then Exit While
            End While
            iDataProviderDescription = New BexCreateDataprovider(iApplication, lDPName)
            ' Gives the dialog its own fresh description, so nothing from the caller's ByRef
            ' argument is shown or changed before OK.
            iDataProviderDescription.pQueryDescription = New OSObjectInformation
        Catch lException As BExDataProviderAlreadyExists
            MsgBox(lException.Message, MsgBoxStyle.OkOnly, BExAddInTexts.BusinessExplorer)
            Return Nothing
        End Try

        Try
            lResult = iDataProviderDescription.ShowDialog(iWindow)
            If lResult = Windows.Forms.DialogResult.OK Then
                ' The caller receives the chosen assignment only when the dialog ends with OK; on
                ' Cancel its argument is left as it was.
                iQueryDescription = iDataProviderDescription.pQueryDescription
                If iDataProviderDescription.Tag IsNot Nothing Then
                    ' On OK, btnOkay_Click leaves the final provider name in Tag. The provider is
                    ' then looked up under that name, which can differ from the proposed one.
                    Return iApplication.DataProviders(iDataProviderDescription.Tag.ToString)
                End If
                Return Nothing
            ElseIf lResult = System.Windows.Forms.DialogResult.Abort Then
                ' Abort is set only by the connection-lost handlers, which put the caught
                ' exception in Tag; it is rethrown here for the caller.
                Throw CType(iDataProviderDescription.Tag, Exception)
            End If
        Finally
            ' Disposes the form on every exit path, including the rethrow above.
            iDataProviderDescription.Dispose()
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Redraws the dialog from pQueryDescription and, when a provider with the given name already
    ''' exists, from its settings. It is called from the constructor and again after each assign or
    ''' delete.
    ''' </summary>
    Private Sub SetProperties(ByVal iApplication As BExApplication, _
                                  ByVal iDataProviderName As String)

        Dim lDataProvider As BExDataProvider = iApplication.DataProviders(iDataProviderName)

        tbxDataProviderName.Text = iDataProviderName
        ' Limits the name the user can type to 30 characters; the proposed name is set first and
        ' is not shortened by this.
        tbxDataProviderName.MaxLength = 30

        Select Case pQueryDescription.ObjType
            Case BExObjects.BExObjectType.BExOBJTYPE_QVIEW
                lblQueryView.Text = BExAddInTexts.QueryView
            Case BExObjects.BExObjectType.BExOBJTYPE_QUERY
                lblQueryView.Text = BExAddInTexts.Query
            Case BExObjects.BExObjectType.BExOBJTYPE_INFOPROV
                lblQueryView.Text = BExAddInTexts.InfoProvider
            Case BExObjects.BExObjectType.BExOBJTYPE_NONE
                lblQueryView.Text = ""
            Case Else
                ' Any object type other than the four handled ones is treated as a program error
                ' rather than shown with a blank label.
                Throw New Exception("BExCreateDataprovider.SetTexts 1: " & pQueryDescription.ObjType.ToString)
        End Select

        If lDataProvider IsNot Nothing Then
            cbxProvideResultOffline.Checked = lDataProvider.ProvideResultOffline
            cbxReferenceView.Checked = lDataProvider.ReferenceQueryView
            ' Copies the InfoCube key and text from the existing provider only when the
            ' description has none. An explicit assignment is never overwritten.
            If pQueryDescription.AttributeKey = "" Then
                pQueryDescription.AttributeKey = lDataProvider.InfoCube
            End If
            If pQueryDescription.AttributeText = "" Then
                pQueryDescription.AttributeText = lDataProvider.InfoCubeText
            End If
        End If

        If pQueryDescription.ObjText = "" Then
            ' Deleting an assignment makes sense only while one is shown. After a delete the fresh
            ' description's text is empty, so the button disables itself.
            btnDeleteAssignment.Enabled = False
        Else
            btnDeleteAssignment.Enabled = True
        End If

        ' Assigning a query is offered only when the connection reports a B4HANA mode other than
        ' NONE.
        If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HANAMODE_NONE Then
            btnAssignQuery.Enabled = False
        Else
            btnAssignQuery.Enabled = True
        End If

        SetTechnicalNames()

    End Sub

    Private Sub Init()
        InitAccessibility()
        InitHelpInfo()
        InitIcons()
        InitTexts()
        InitTooltips()
        InitSafetyBeltControl()
    End Sub

    Private Sub InitAccessibility()
    End Sub

    ''' <summary>
    ''' Context help is wired only while connected, since the help address comes from the
    ''' connection's URL services.
    ''' </summary>
    Private Sub InitHelpInfo()
        If CommunicationFactory.Connected Then
            hlpDataProv.HelpNamespace = BExURLServices.GetDocuUrl(BExURLServices.BExTopic.mapid_crvedh14, "", Nothing)
            hlpDataProv.SetHelpNavigator(Me, HelpNavigator.Index)
        End If
    End Sub

    Private Sub InitIcons()
        btnTechnicalNames.ImageList = BExSharedImageList.SmallImageList
        ' The three buttons share the common small image list; the indices select their images in
        ' it.
        btnTechnicalNames.ImageIndex = 450

        btnDeleteAssignment.ImageList = BExSharedImageList.SmallImageList
        btnDeleteAssignment.ImageIndex = 368

        btnAssignQuery.ImageList = BExSharedImageList.SmallImageList
        btnAssignQuery.ImageIndex = 59
    End Sub

    Private Sub InitTexts()
        Me.Text = BExAddInTexts.CreateDataProvider
        lblDataprovider.Text = BExAddInTexts.DataProvider
        ' This label text is only a default; SetProperties replaces it with the label for the
        ' assigned object type.
        lblQueryView.Text = BExAddInTexts.QueryView
        lblInfocube.Text = BExAddInTexts.InfoCube

        btnOkay.Text = BExAddInTexts.Ok
        btnCancel.Text = BExAddInTexts.Cancel

        cbxProvideResultOffline.Text = BExAddInTexts.ProvideResultOffline
        cbxReferenceView.Text = BExAddInTexts.ReferenceTheAssignedQueryView
    End Sub

    Private Sub InitTooltips()
        SetTooltips()
    End Sub

    ''' <summary>
    ''' Shows the cell-limit control only when the server defines a default or a maximum limit.
    ''' Otherwise the control is hidden, and the controls below it and the form itself move up by
    ''' its height so no empty gap remains.
    ''' </summary>
    Private Sub InitSafetyBeltControl()
        Dim lDEF As String
        Dim lMAX As String

        lDEF = CommunicationFactory.SAPConnection.CustomPropertyGet("ANALYZER_LIMIT_DEF")
        lMAX = CommunicationFactory.SAPConnection.CustomPropertyGet("ANALYZER_LIMIT_MAX")

        If lDEF <> "" OrElse lMAX <> "" Then
            BExSafetyBeltSettings1.Visible = True
            BExSafetyBeltSettings1.Initialize(lDEF, lMAX)
        Else
            BExSafetyBeltSettings1.Visible = False

            btnTechnicalNames.Top = btnTechnicalNames.Top - BExSafetyBeltSettings1.Height
            btnOkay.Top = btnOkay.Top - BExSafetyBeltSettings1.Height
            btnCancel.Top = btnCancel.Top - BExSafetyBeltSettings1.Height

            Me.Height = Me.Height - BExSafetyBeltSettings1.Height
        End If
    End Sub

#Region "methods processParameters / processAssignments"
    Private Sub ProcessAssignQuery()
        Dim lOSOpenResult As OSOpenResult
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' file open dialog
            lOSOpenResult = BExHelpWindows.OpenQuery(True)

            If lOSOpenResult Is Nothing Then
                ' A Nothing result means the user cancelled; the Finally block still restores the
                ' cursor.
                Exit Sub
            End If

            ' Marked as changed once a selection came back, even if the checks below then keep the
            ' old description.
            pQueryChanged = True

            ' A pick is taken only when it carries an identifier: the technical name for an
            ' InfoProvider, the key for a query or query view. Any other type leaves the
            ' description unchanged, but the form is still redrawn.
            Select Case lOSOpenResult.SelectedObjectInfo.ObjType
                Case BExObjects.BExObjectType.BExOBJTYPE_INFOPROV 'BICS_TYPE_INFOPROVIDER
                    If lOSOpenResult.SelectedObjectInfo.ObjTechName <> "" Then
                        pQueryDescription = lOSOpenResult.SelectedObjectInfo
                    End If
                Case BExObjects.BExObjectType.BExOBJTYPE_QUERY 'BICS_TYPE_CQ
                    If lOSOpenResult.SelectedObjectInfo.ObjKey <> "" Then
                        pQueryDescription = lOSOpenResult.SelectedObjectInfo
                    End If
                Case BExObjects.BExObjectType.BExOBJTYPE_QVIEW 'BICS_TYPE_QUERYVIEW
                    If lOSOpenResult.SelectedObjectInfo.ObjKey <> "" Then
                        pQueryDescription = lOSOpenResult.SelectedObjectInfo
                    End If
            End Select
            SetProperties(pApplication, pDataProviderName)
            Return

        Catch lBExConnectionLostException As BExApplication.BExConnectionLostException
            ' A lost connection ends the dialog with Abort and parks the exception in Tag;
            ' CreateNewDataProvider rethrows it after ShowDialog returns.
            Me.Close()
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
            Me.Tag = lBExConnectionLostException
        Catch ex As Exception
            ' Any other failure is wrapped with a fixed message and passed up through the event
            ' handler.
            Throw New Exception("CriticalProgramError", ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#Region "property pQueryChanged"
    Private Sub ProcessDeleteAssignment()
        Dim lDescription As New OSObjectInformation
        Try
            ' Clearing the assignment means swapping in an empty description. SetProperties then
            ' resolves its object type and clears the fields and the delete button.
            pQueryDescription = lDescription
            pQueryChanged = True
            SetProperties(pApplication, pDataProviderName)
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub
#End Region

    Private Sub ProcessTechnicalNames()
        ' The technical-names flag is shared on BExConnect rather than held by this form, so
        ' toggling it also changes what other users of that flag show.
        BExConnect.DisplayTechnicalNames = Not BExConnect.DisplayTechnicalNames
        SetTechnicalNames()
    End Sub

    Private Sub SetTechnicalNames()
        If pQueryDescription.ObjType <> BExObjects.BExObjectType.BExOBJTYPE_NONE Then
            If BExConnect.DisplayTechnicalNames Then
                ' With technical names on, each text is followed by its bracketed technical name,
                ' e.g. text "Sales" and name "ZQ_SALES" give "Sales [ZQ_SALES]".
                tbxQueryView.Text = pQueryDescription.ObjText + " [" + pQueryDescription.ObjTechName + "]"
                tbxAssignInfoCube.Text = pQueryDescription.AttributeText + "[" + pQueryDescription.AttributeKey + "]"
            Else
                tbxQueryView.Text = pQueryDescription.ObjText
                tbxAssignInfoCube.Text = pQueryDescription.AttributeText
            End If
        Else
            ' With no assignment both fields are blanked, whatever the technical-names setting.
            tbxQueryView.Text = ""
            tbxAssignInfoCube.Text = ""
        End If
        ' Refreshes the tooltips so they match the text just written.
        SetTooltips()
    End Sub

#Region "Tooltips"
    Private Sub SetTooltips()
        ' Calls the hover handlers directly to set every tooltip at once; they ignore their
        ' arguments, so passing Me and Nothing is enough.
        tbxDataProviderName_MouseHover(Me, Nothing)
        tbxAssignInfoCube_MouseHover(Me, Nothing)
        tbxQueryView_MouseHover(Me, Nothing)
        btnAssignQuery_MouseHover(Me, Nothing)
        btnDeleteAssignment_MouseHover(Me, Nothing)
        btnTechnicalNames_MouseHover(Me, Nothing)
    End Sub
#End Region
#End Region

#End Region

#Region "Events"
    Private Sub btnAssignQuery_Click(ByVal iSender As Object, _
                                     ByVal iEventArgs As EventArgs) Handles btnAssignQuery.Click
        ProcessAssignQuery()
    End Sub


    Private Sub btnAssignQuery_MouseHover(ByVal iSender As Object, ByVal iEventArgs As EventArgs) Handles btnAssignQuery.MouseHover
        Me.ttpBExCreateDataProvider.SetToolTip(Me.btnAssignQuery, BExAddInTexts.AssignQueryView)
    End Sub

    Private Sub btnCancel_Click(ByVal iSender As Object, _
                                ByVal iEventArgs As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnDeleteAssignment_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDeleteAssignment.Click
        ProcessDeleteAssignment()
    End Sub

    Private Sub btnDeleteAssignment_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnDeleteAssignment.MouseHover
        Me.ttpBExCreateDataProvider.SetToolTip(Me.btnDeleteAssignment, BExAddInTexts.DeleteAssignmentOfQueryView)
    End Sub

    Private Sub btnOkay_Click(ByVal iSender As Object, _
                              ByVal iEventArgs As EventArgs) Handles btnOkay.Click

        Dim lParameter As New BExParameter
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' Only trailing blanks are removed. The TextChanged handler runs on this assignment
            ' and keeps pDataProviderName equal to the trimmed name.
            tbxDataProviderName.Text = tbxDataProviderName.Text.TrimEnd
            If tbxDataProviderName.Text = "" Then
                MsgBox(BExAddInTexts.AssignName, _
                       MsgBoxStyle.Information, _
                       BExAddInTexts.BusinessExplorer)
                ' DialogResult None keeps the modal dialog open so the user can correct the name.
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                Exit Sub
            End If

            ' The name may have been edited since construction, so it is checked again against
            ' existing providers.
            If pApplication.DataProviders(tbxDataProviderName.Text) IsNot Nothing Then
                MsgBox(BExAddInTexts.PleaseUseANewName, _
                MsgBoxStyle.Information, _
                BExAddInTexts.BusinessExplorer)
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                Exit Sub
            End If

            ' The chosen name goes into Tag so CreateNewDataProvider can look up the created
            ' provider after OK.
            Me.Tag = tbxDataProviderName.Text

            ' QUERY is first set to the object key. The InfoProvider and query branches add QUERY
            ' again with another value; how a repeated name is resolved is up to BExParameter.
            lParameter.Add("QUERY", pQueryDescription.ObjKey)
            Select Case pQueryDescription.ObjType
                Case BExObjects.BExObjectType.BExOBJTYPE_INFOPROV
                    ' The InfoProvider is passed as its technical name with a prefix picked by
                    ' sub-type: "!!I" for an InfoCube, "!!A" otherwise, e.g. "!!IZSALES".
                    Dim tCIProv As String = ""

                    If pQueryDescription.SubObjType = BExObjects.BExObjectType.BExOBJTYPE_INFOCUBE Then
                        tCIProv = "!!I" & pQueryDescription.ObjTechName
                    Else
                        tCIProv = "!!A" & pQueryDescription.ObjTechName
                    End If

                    lParameter.Add("INFOCUBE", pQueryDescription.ObjTechName)
                    lParameter.Add("DATA_PROVIDER", tbxDataProviderName.Text)
                    lParameter.Add("QUERY", tCIProv)
                    lParameter.Add("CMD", "SET_DATA_PROVIDER")
                Case BExObjects.BExObjectType.BExOBJTYPE_QUERY
                    lParameter.Add("INFOCUBE", pQueryDescription.AttributeKey)
                    lParameter.Add("DATA_PROVIDER", tbxDataProviderName.Text)
                    lParameter.Add("QUERY", pQueryDescription.ObjTechName)
                    lParameter.Add("GENUNIID", pQueryDescription.ObjKey)
                    lParameter.Add("CMD", "SET_DATA_PROVIDER")
                Case BExObjects.BExObjectType.BExOBJTYPE_QVIEW
                    ' A query view is passed by its technical name as DATA_PROVIDER_ID instead of
                    ' by QUERY or INFOCUBE.
                    lParameter.Add("DATA_PROVIDER_ID", pQueryDescription.ObjTechName)
                    lParameter.Add("DATA_PROVIDER", tbxDataProviderName.Text)
                    lParameter.Add("CMD", "SET_DATA_PROVIDER")
                ' With no assignment only the name and command are sent.
                Case Else 'delete
                    lParameter.Add("DATA_PROVIDER", tbxDataProviderName.Text)
                    lParameter.Add("CMD", "SET_DATA_PROVIDER")
            End Select

            Dim tIsVisible As String
            If cbxReferenceView.Checked Then
                tIsVisible = "X"
            Else
                tIsVisible = ""
            End If
            ' Check boxes are sent as "X" when checked and as an empty string when not.
            lParameter.Add("RQV", 0, tIsVisible)

            'Pass ProvideResultOffline to the Backend
            If cbxProvideResultOffline.Checked Then
                tIsVisible = "X"
            Else
                tIsVisible = ""
            End If
            lParameter.Add("PROFF", 0, tIsVisible)

            ' A cell limit is sent only when the control is shown and a number is selected. An
            ' empty selection omits the parameter.
            If BExSafetyBeltSettings1.Visible = True Then
                Dim tSelectedLimit As String = BExSafetyBeltSettings1.GetSelectedNumber()
                If tSelectedLimit <> "" Then
                    lParameter.Add("CELL_LIMIT", tSelectedLimit)
                End If
            End If

            ' Sends the command to the backend. A lost connection here is handled by the first
            ' Catch below.
            pApplication.Process(lParameter)

            ' Set before the follow-up updates, so the result is already OK when Close runs.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK

            ' The lookup uses pDataProviderName, which TextChanged keeps in step with the name
            ' typed and sent above.
            Dim lDataProvider As BExDataProvider = pApplication.DataProviders(pDataProviderName)
            If lDataProvider IsNot Nothing AndAlso lDataProvider.View <> "" Then
                ' The assigned object's display text is copied into the provider only when the
                ' provider has a view.
                lDataProvider.ViewText = pQueryDescription.ObjText
            End If

            ' The follow-up refresh is skipped when the design-mode option is active. Variables
            ' are submitted only when the server version check passes, and the frontend update
            ' comes after that.
            If (Not BExUtil.isActiveANA_DESIGNMODE_OPT) Then
                If BExUtil.CheckServerVersion("70013") Then
                    pApplication.VariableContainer.SubmitVariables(False, False)
                End If
                pApplication.FrontendUpdate(False, True, Nothing)
            End If
            If lDataProvider IsNot Nothing Then
                ' The check-box and limit settings are also set on the local provider object, so
                ' it matches what was sent.
                lDataProvider.SetReferenceQueryView(cbxReferenceView.Checked)
                'Set ProvideResultOffline at DataProvider
                lDataProvider.SetProvideResultOffline(cbxProvideResultOffline.Checked)
                If BExSafetyBeltSettings1.Visible = True Then
                    lDataProvider.SetCellLimit(BExSafetyBeltSettings1.GetSelectedNumber())
                End If
            End If

            Me.Close()

        Catch lBExConnectionLostException As BExApplication.BExConnectionLostException
            ' Hidden first so the dialog disappears at once; Abort and the exception in Tag are
            ' then picked up by CreateNewDataProvider.
            Me.Hide()
            Me.Close()
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
            Me.Tag = lBExConnectionLostException
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

#Region "Technical Names Button Event Handlers"
    Private Sub btnTechnicalNames_Click(ByVal sender As Object, _
                                        ByVal e As EventArgs) Handles btnTechnicalNames.Click
        ProcessTechnicalNames()
    End Sub

    Private Sub btnTechnicalNames_MouseHover(ByVal sender As Object, _
                                             ByVal e As EventArgs) Handles btnTechnicalNames.MouseHover
        ' The tooltip describes what the next click does, so it reads the opposite of the current
        ' setting.
        If BExConnect.DisplayTechnicalNames Then
            ttpBExCreateDataProvider.SetToolTip(btnTechnicalNames, _
                                                BExAddInTexts.DoNotDisplayTechnicalNames)
        Else
            ttpBExCreateDataProvider.SetToolTip(btnTechnicalNames, _
                                                BExAddInTexts.DisplayTechnicalNames)
        End If
    End Sub
#End Region

#Region "PictureBox Event Handler"
    ''' <summary>
    ''' Sends a left-button release to the matching button handler. The same pattern is used by the
    ''' two handlers below.
    ''' </summary>
    Private Sub pcbAssignQuery_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            btnAssignQuery_Click(sender, e)
        End If
    End Sub

    Private Sub pcbDeleteAssignment_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            btnDeleteAssignment_Click(sender, e)
        End If
    End Sub

    Private Sub pcbTechnicalNames_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            btnTechnicalNames_Click(sender, e)
        End If
    End Sub
#End Region

    Private Sub tbxAssignInfoCube_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles tbxAssignInfoCube.MouseHover
        ' The tooltip repeats the field's current text, which helps when the text is wider than
        ' the box.
        Me.ttpBExCreateDataProvider.SetToolTip(Me.tbxAssignInfoCube, Me.tbxAssignInfoCube.Text)
    End Sub

    Private Sub tbxDataProviderName_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles tbxDataProviderName.MouseHover
        Me.ttpBExCreateDataProvider.SetToolTip(tbxDataProviderName, tbxDataProviderName.Text)
    End Sub

    Private Sub tbxDataProviderName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbxDataProviderName.TextChanged
        ' Keeps the provider name used by SetProperties and the OK handler equal to what the user
        ' typed.
        Me.pDataProviderName = Me.tbxDataProviderName.Text
        ' OK stays disabled while the name is empty or only blanks, which backs up the empty check
        ' in btnOkay_Click.
        If Me.tbxDataProviderName.Text.Trim = "" Then
            Me.btnOkay.Enabled = False
        Else
            Me.btnOkay.Enabled = True
        End If
    End Sub

    Private Sub tbxQueryView_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles tbxQueryView.MouseHover
        Me.ttpBExCreateDataProvider.SetToolTip(tbxQueryView, tbxQueryView.Text)
    End Sub

#End Region

End Class
