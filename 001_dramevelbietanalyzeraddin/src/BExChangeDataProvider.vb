' Lets the user view and change how one named data provider of the application is set up: which
' query, query view or InfoProvider it is assigned to, whether its result is provided offline,
' whether the assigned view is referenced, and an optional cell limit. The shared
' ChangeDataProvider function builds the dialog, shows it modally and hands the edited query
' description back to the caller. The constructor first runs Init to fill texts, icons, help and
' the limit control, and then SetProperties loads the provider's current values. Assign and delete
' only change the form's working copy, pQueryDescription, and set pQueryChanged; the provider
' itself is changed only in btnOkay_Click. SetQuery, SetTechnicalNames, SetAccessibility and
' SetTooltips run as a chain to keep the labels, texts, accessible names and tooltips in step
' after each change.
Imports System.ComponentModel

Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.plugin
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.BExOpenSaveServices

<CLSCompliant(False)> Public Class BExChangeDataProvider
    Inherits System.Windows.Forms.Form

#Region "Declaration"

#Region "Events"
    ''' <summary>
    ''' Raised from btnOkay_Click only when a query was assigned or deleted, after the provider has
    ''' been reset and variables handled.
    ''' </summary>
    Public Event DataProviderAssignmentChanged()
#End Region

#Region "Private Members"
    ''' <summary> variable 'pApplication' contains a pointer to the application object </summary>
    Private pApplication As BExApplication = Nothing
    ' English: variable "pDataProviderName" contains the Data Provider name;
    ' Deutsch: Variable pDataProviderName enthaelt den Datenanbieternamen
    Private pDataProviderName As String = Nothing
    ' English: Variable "pQueryChanged" indicates whether the Query was changed or not during the ChangeDataProvider() method.
    ' Deutsch: Variable pQueryChanged enthaelt Information, ob die Query waehrend des Change DataProvider - Durchlaufs gewechselt wurde.
    Private pQueryChanged As Boolean = False
    ' common description information of selected query
    Private pQueryDescription As OSObjectInformation
#End Region

#End Region

#Region "Inner Classes"
    ''' <summary>
    ''' Exception raised when Data Provider is not found
    ''' </summary>
    ''' <remarks/>
    Private Class BExDataProviderDoesNotExist
        Inherits System.Exception

        ''' <summary>
        ''' Name of the provider that was not found, kept so the message can be built when it is
        ''' read.
        ''' </summary>
        Private pDPName As String

        ''' <summary>
        ''' Builds the message from the localized text for the stored name each time it is read,
        ''' rather than passing it to the base constructor.
        ''' </summary>
        Public Overrides ReadOnly Property Message() As String
            Get
                Return BExAddInTexts.DataProviderDoesNotExist(pDPName)
            End Get
        End Property

        Friend Sub New(ByVal iDPName As String)
            pDPName = iDPName
        End Sub
    End Class
#End Region

#Region "Construction and (other) Initialization"
    ''' <summary>
    '''   Private default constructor can not be used
    ''' </summary>
    ''' <remarks/>
    Private Sub New()
        InitializeComponent()

        ' Runs after InitializeComponent, so every control Init touches already exists.
        Init()
    End Sub

    ''' <summary>
    ''' Checks that the provider exists before storing anything, so a form for an unknown name is
    ''' never filled; ChangeDataProvider catches the exception and shows its message.
    ''' </summary>
    Friend Sub New(ByVal iApplication As BExExcelApplication, ByVal iDataProviderName As String, ByVal iQueryDescription As OSObjectInformation)
        Me.New()

        ' English: <exception cref="BExChangeDataProvider.BExDataProviderDoesNotExist"></exception>
        If iApplication.DataProviders.Item(iDataProviderName) Is Nothing Then
            Throw New BExDataProviderDoesNotExist(iDataProviderName)
        End If
        pApplication = iApplication
        ' The name, not a provider reference, is kept; later methods look the provider up again by
        ' this name.
        pDataProviderName = iDataProviderName
        ' common description information of selected query 
        pQueryDescription = iQueryDescription
        pQueryDescription.ObjType = iQueryDescription.ObjType

        ' Must come last, because SetProperties reads pApplication and pDataProviderName, which
        ' are only set just above.
        SetProperties(iApplication, iDataProviderName)
    End Sub

    ''' <summary>
    ''' Returns the application's provider for iDPName whether the dialog ended with OK or not, and
    ''' returns Nothing after a message box when no provider has that name. iQueryDescription is
    ''' ByRef and is overwritten with the dialog's working copy only when ShowDialog returns OK.
    ''' </summary>
    Friend Shared Function ChangeDataProvider(ByVal iWindow As System.Windows.Forms.IWin32Window, ByVal iApplication As BExApplication, ByVal iDPName As String, ByRef iQueryDescription As OSObjectInformation) As BExDataProvider
        Dim lChangeDataProvider As BExChangeDataProvider

        Try
            ' The application is cast to BExExcelApplication because the constructor requires that
            ' type.
            lChangeDataProvider = New BExChangeDataProvider(CType(iApplication, BExExcelApplication), iDPName, iQueryDescription)
        Catch ex As BExChangeDataProvider.BExDataProviderDoesNotExist
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, BExAddInTexts.BusinessExplorer)
            Return Nothing
        End Try

        'BusinessExplorer sometimes crash during refresh of c# tests for the application. BEx application crashed if clicking on (Delete Assignment) button 
        'even if the user clicked on cancel button. this is due to account also for the cancel case.
        If (lChangeDataProvider.ShowDialog(iWindow) = Windows.Forms.DialogResult.OK) Then
            iQueryDescription = lChangeDataProvider.pQueryDescription
        End If
        ' The dialog is disposed here on every path after it is shown, because it is created anew
        ' for each call.
        lChangeDataProvider.Dispose()
        Return iApplication.DataProviders(iDPName)
    End Function

    ''' <summary>
    '''   Properties of this class will be set
    ''' </summary>
    ''' <remarks/>
    Private Sub SetProperties(ByVal iApplication As BExExcelApplication, ByVal iDataProviderName As String)
        ' Loads the provider's current settings into the controls. When no provider is found, the
        ' offline box is cleared and the reference box is checked.
        Dim _dataProvider As BExDataProvider = iApplication.DataProviders(iDataProviderName)

        tbxDataProviderName.Text = iDataProviderName

        If (Not _dataProvider Is Nothing) Then
            cbxProvideResultOffline.Checked = _dataProvider.ProvideResultOffline
            cbxReferenceView.Checked = _dataProvider.ReferenceQueryView
        Else
            cbxProvideResultOffline.Checked = False
            cbxReferenceView.Checked = True
        End If
        If (Not _dataProvider Is Nothing) Then
            ' The provider's own query description replaces the one passed to the constructor, so
            ' the dialog starts from what is currently assigned.
            pQueryDescription = _dataProvider.QueryDescription
        End If

        ' Safetly Belt Settings
        Dim lLimit As String = ""

        Dim lIndex As BExDataProvider = pApplication.DataProviders.Item(pDataProviderName)
        If (Not (lIndex Is Nothing)) Then
            lLimit = lIndex.CellLimit
        End If

        ' An empty limit leaves the limit control at the selection it got from
        ' InitSafetyBeltControl.
        If (lLimit <> "") Then
            Me.BExSafetyBeltSettings1.SetSelection(lLimit)
        End If

        ' Assigning a query is only enabled when the connection's mode value is anything other
        ' than none.
        If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.none Then
            btnAssignQuery.Enabled = False
        Else
            btnAssignQuery.Enabled = True
        End If

        ' Fills the query label and text boxes from the description loaded above.
        SetQuery()
    End Sub

    Private Sub Init()
        'initialize Accessibility 
        InitAccessibility()

        'initialize HelpInfo
        InitHelpInfo()

        'initialize Icons
        InitIcons()

        'initialize Texts
        InitTexts()

        'initialize Tooltips
        InitTooltips()

        'initialize safetybeltsettings control
        InitSafetyBeltControl()

    End Sub

    Private Sub InitAccessibility()
        btnDeleteAssignment.AccessibleName = BExAddInTexts.DeleteAssignmentOfQueryView
        btnAssignQuery.AccessibleName = BExAddInTexts.AssignQueryView

    End Sub ' InitAccessibility

    ''' <summary>
    ''' The help link is only set up while a connection exists; without one the form has no help
    ''' namespace.
    ''' </summary>
    Private Sub InitHelpInfo()
        If (CommunicationFactory.Connected) Then
            hlpDataProv.HelpNamespace = BExURLServices.GetDocuUrl(BExURLServices.BExTopic.TOPIC_CHANGE_DATA_PROVIDER, "", Nothing)
            hlpDataProv.SetHelpNavigator(Me, HelpNavigator.Index)
        End If
    End Sub ' InitHelpInfo

    Private Sub InitIcons()
        'ensure this icons are initialized
        btnTechnicalNames.ImageList = BExSharedImageList.SmallImageList
        btnTechnicalNames.ImageIndex = 450

        btnDeleteAssignment.ImageList = BExSharedImageList.SmallImageList
        btnDeleteAssignment.ImageIndex = 368

        btnAssignQuery.ImageList = BExSharedImageList.SmallImageList
        btnAssignQuery.ImageIndex = 59
    End Sub ' InitIcons

    Private Sub InitTexts()
        ' Every visible caption comes from the localized text class rather than from the designer.
        Text = BExAddInTexts.ChangeDataProvider
        btnOkay.Text = BExAddInTexts.Ok
        btnCancel.Text = BExAddInTexts.Cancel

        lblDataProvider.Text = BExAddInTexts.DataProvider
        lblInfocube.Text = BExAddInTexts.InfoCube
        cbxProvideResultOffline.Text = BExAddInTexts.ProvideResultOffline
        cbxReferenceView.Text = BExAddInTexts.ReferenceTheAssignedQueryView

    End Sub

    Private Sub InitTooltips()

        ' Tooltips mirror the current control texts, so the same routine is called again later
        ' from SetTechnicalNames.
        SetTooltips()

    End Sub

    ''' <summary>
    ''' Shows the limit control when at least one of the two custom properties has a value. When
    ''' both are empty it hides the control, moves the buttons below it up by its height and shrinks
    ''' the form by the same amount; for example, a control 40 pixels high moves the three buttons
    ''' up 40 pixels and makes the form 40 pixels shorter.
    ''' </summary>
    Private Sub InitSafetyBeltControl()
        ' Read custom properties
        Dim iLimitDef As String = CommunicationFactory.SAPConnection.CustomPropertyGet("ANALYZER_LIMIT_DEF")
        Dim iLimitMax As String = CommunicationFactory.SAPConnection.CustomPropertyGet("ANALYZER_LIMIT_MAX")
        If (Not (iLimitDef = "") OrElse Not (iLimitMax = "")) Then
            'show Safetybelt settings 
            Me.BExSafetyBeltSettings1.Visible = True
            Me.BExSafetyBeltSettings1.Initialize(iLimitDef, iLimitMax)
        Else
            Me.BExSafetyBeltSettings1.Visible = False
            ' Adjust positions to get a fine form
            Me.btnTechnicalNames.Top -= BExSafetyBeltSettings1.Height
            Me.btnOkay.Top -= BExSafetyBeltSettings1.Height
            Me.btnCancel.Top -= BExSafetyBeltSettings1.Height
            Me.Height -= BExSafetyBeltSettings1.Height
        End If
    End Sub 'InitSafetyBeltControl

#Region "Execute Actions of Controls"
    ''' <summary>
    '''   Query will be assigned
    ''' </summary>
    ''' <remarks/>
    Private Sub ProcessAssignQuery()
        ' Lets the user pick an object and, when it has a usable key, makes it the working query
        ' description. Nothing on the data provider changes until OK is pressed.
        Dim obio As OSOpenResult
        Dim objInfo As OSObjectInformation

        Try
            Cursor = Cursors.WaitCursor

            ' Now open query
            obio = BExHelpWindows.OpenQuery(True)

            ' The Finally block still restores the cursor after this early return, and
            ' pQueryChanged stays as it was.
            If (obio Is Nothing) Then Return ' no query selected

            ' Set as soon as something is selected, even if the checks below reject it and leave
            ' pQueryDescription unchanged; OK will then reset the provider with the previous
            ' description.
            pQueryChanged = True

            ' Query selected
            objInfo = obio.SelectedObjectInfo
            Select Case objInfo.ObjType
                Case BExObjectType.InfoProvider
                    ' InfoProviders are accepted by technical name, queries and query views by
                    ' key; any other object type is ignored.
                    If (objInfo.ObjTechName <> "") Then
                        pQueryDescription = objInfo
                    End If
                Case BExObjectType.Query
                    If (objInfo.ObjKey <> "") Then
                        pQueryDescription = objInfo
                    End If
                Case BExObjectType.QueryView
                    If (objInfo.ObjKey <> "") Then
                        pQueryDescription = objInfo
                    End If
            End Select
            SetQuery()
        Catch ex As BExApplication.BExConnectionLostException
            ' On a lost connection the form closes with an Abort result and keeps the exception in
            ' Tag for whoever inspects the form.
            Close()
            DialogResult = Windows.Forms.DialogResult.Abort
            Tag = ex
        Catch ex As Exception
            ' Any other failure is wrapped in a generic exception that keeps the original as its
            ' inner exception.
            Throw New Exception("CriticalProgramError", ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub ' ProcessAssignQuery

    Private Sub ProcessDeleteAssignment()
        ' A fresh description stands for "no assignment"; SetQuery and SetTechnicalNames then
        ' empty the label and text boxes.
        Dim lQueryDescription As New OSObjectInformation
        Try
            '  kein Query zugewiesen
            pQueryDescription = lQueryDescription

            ' Marked as changed so that OK resets the provider with the empty description.
            pQueryChanged = True
            SetQuery()
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub 'ProcessDeleteAssignment

    Private Sub ProcessTechnicalNames()
        ' Flips the setting that SetTechnicalNames, SetAccessibility and the technical-names
        ' tooltip all read, then redraws the texts.
        BExConnect.DisplayTechnicalNames = Not (BExConnect.DisplayTechnicalNames)
        SetTechnicalNames()
    End Sub ' ProcessTechnicalNames

#End Region

#Region "Setting of Content of Controls"
    Private Sub SetAccessibility()
        ' Accessible names copy the box texts, so this must run after SetTechnicalNames has filled
        ' them.
        tbxInfoCube.AccessibleName = tbxInfoCube.Text
        tbxQueryView.AccessibleName = tbxQueryView.Text

        If BExConnect.DisplayTechnicalNames Then
            btnTechnicalNames.AccessibleName = BExAddInTexts.DoNotDisplayTechnicalNames
        Else
            btnTechnicalNames.AccessibleName = BExAddInTexts.DisplayTechnicalNames
        End If

    End Sub 'SetAccessibility

    ''' <summary>
    ''' Sets the label for the type of the working description and throws for any type other than
    ''' the four listed. It then enables the delete button for this provider when the design-mode
    ''' option is active or the provider is online, and disables it otherwise; if no provider has
    ''' the name, the button keeps its state.
    ''' </summary>
    Private Sub SetQuery()

        Select Case pQueryDescription.ObjType
            Case BExObjectType.QueryView
                lblQueryView.Text = BExAddInTexts.QueryView
            Case BExObjectType.Query
                lblQueryView.Text = BExAddInTexts.Query
            Case BExObjectType.InfoProvider
                lblQueryView.Text = BExAddInTexts.InfoProvider
            Case BExObjectType.ANY ' this is the case, when empty dummy values are put into pQueryDescription in function ProcessDeleteAssignment() 
                lblQueryView.Text = ""
            Case Else
                Throw New Exception("BExChangeDateProvider.SetTexts: Invalid Object Type: " + pQueryDescription.ObjType.ToString)
        End Select

        For Each dataProvider As BExDataProvider In pApplication.DataProviders
            If dataProvider.Name = pDataProviderName Then
                'for DataProvider.Online enabled
                If (BExUtil.isActiveANA_DESIGNMODE_OPT = True) Then

                    Me.btnDeleteAssignment.Enabled = True
                    Exit For
                Else
                    'Enable this button only if the DP is online
                    If (dataProvider.Online) Then
                        Me.btnDeleteAssignment.Enabled = True

                    Else
                        Me.btnDeleteAssignment.Enabled = False

                    End If
                    Exit For
                End If
            End If
        Next

        ' Always ends by refreshing the texts, which in turn refreshes accessibility names and
        ' tooltips.
        SetTechnicalNames()

    End Sub 'SetQuery

    Private Sub SetTechnicalNames()
        If (pQueryDescription.ObjType <> BExObjectType.ANY) Then
            If (BExConnect.DisplayTechnicalNames) Then
                ' With technical names on, the key is appended in brackets; for example, text
                ' "Sales" and technical name "Q1" show "Sales [Q1]". The InfoCube box adds its key
                ' with no space before the bracket.
                tbxQueryView.Text = pQueryDescription.ObjText + " [" + pQueryDescription.ObjTechName + "]"
                tbxInfoCube.Text = pQueryDescription.AttributeText + "[" + pQueryDescription.AttributeKey + "]"
            Else
                tbxQueryView.Text = pQueryDescription.ObjText
                tbxInfoCube.Text = pQueryDescription.AttributeText
            End If
        Else
            tbxQueryView.Text = ""
            tbxInfoCube.Text = ""
        End If
        ' Must follow the text update, because accessible names and tooltips are copied from the
        ' boxes' new texts.
        SetAccessibility()
        SetTooltips()
    End Sub 'SetTechnicalNames

    Private Sub SetTooltips()
        ' Calls the hover handlers directly so that tooltips are set before any hover; none of the
        ' handlers reads sender or e, so Nothing is passed.
        tbxDataProviderName_MouseHover(Me, Nothing)
        tbxInfoCube_MouseHover(Me, Nothing)
        tbxQueryView_MouseHover(Me, Nothing)
        btnAssignQuery_MouseHover(Me, Nothing)
        btnDeleteAssignment_MouseHover(Me, Nothing)
        btnTechnicalNames_MouseHover(Me, Nothing)
    End Sub 'SetTooltips

#End Region

#End Region

#Region "OnClick"
    Private Sub btnAssignQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAssignQuery.Click
        Try
            ' Any exception from the assignment is wrapped again before leaving the click handler.
            ProcessAssignQuery()
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Hide()
    End Sub

    Private Sub btnDeleteAssignment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteAssignment.Click
        'delete the assignment
        ProcessDeleteAssignment()

    End Sub

    ''' <summary>
    ''' Applies the dialog to the provider in a fixed order: reset it with the new query if one was
    ''' assigned or deleted, update the front end, handle variables, raise the event, then write the
    ''' reference, offline and cell-limit settings whether or not the query changed.
    ''' </summary>
    Private Sub btnOkay_Click(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles btnOkay.Click
        Try
            Cursor = Cursors.WaitCursor

            Dim lDataProvider As BExDataProvider = pApplication.DataProviders.Item(pDataProviderName)
            Dim lInt As Integer = -1
            Dim lBITS As String = ""
            Dim lParameter As New BExParameter

            ' When the limit control is hidden, the limit text stays empty.
            If (BExSafetyBeltSettings1.Visible = True) Then lBITS = BExSafetyBeltSettings1.GetSelectedNumber

            'Validate the number of the selection and reser lBITS
            Try
                ' A number is passed on as an integer with an empty text; for example "1000" gives
                ' lInt 1000 and an empty lBITS. If the text cannot be converted, lInt stays -1 and
                ' the text is passed on unchanged.
                lInt = CInt(lBITS)
                lBITS = ""
            Catch ex As Exception
                lInt = -1
            End Try

            If (pQueryChanged) Then
                lDataProvider.ResetDataprovider(pQueryDescription, lInt, lBITS)
                ' The front end is updated right after the reset, except when the design-mode
                ' option is active.
                If BExUtil.isActiveANA_DESIGNMODE_OPT = False Then
                    pApplication.FrontendUpdate(False, True, Nothing)
                End If
                'Check if BW supports Begin of Transaction
                If (BExUtil.CheckServerVersion("70013")) Then
                    ' Variables are submitted unless they are possible and necessary and have not
                    ' been submitted yet, in which case they are left untouched.
                    If (pApplication.VariableContainer.Possible) AndAlso (pApplication.VariableContainer.Neccessary) AndAlso (Not pApplication.VariableContainer.Submitted) Then
                        'DO NOTHING
                    Else
                        pApplication.VariableContainer.SubmitVariables(False, False)
                    End If
                End If

                RaiseEvent DataProviderAssignmentChanged()
            End If
            If Not lDataProvider Is Nothing Then
                lDataProvider.SetReferenceQueryView(cbxReferenceView.Checked)
                lDataProvider.SetProvideResultOffline(cbxProvideResultOffline.Checked)
                If (BExSafetyBeltSettings1.Visible = True) Then
                    ' The cell limit is stored as the control's selected text, separate from the
                    ' integer passed to ResetDataprovider.
                    lDataProvider.SetCellLimit(BExSafetyBeltSettings1.GetSelectedNumber)
                End If
            End If

            ' Closing ends the ShowDialog call in ChangeDataProvider; that function returns the
            ' description only when the result is OK.
            Close()
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub btnTechnicalNames_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.Click
        ProcessTechnicalNames()
    End Sub

#End Region

#Region "OnMouseHover"
    Private Sub btnAssignQuery_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAssignQuery.MouseHover
        ttpBExChangeDataProvider.SetToolTip(btnAssignQuery, BExAddInTexts.AssignQueryView)
    End Sub

    Private Sub btnDeleteAssignment_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteAssignment.MouseHover
        ttpBExChangeDataProvider.SetToolTip(btnDeleteAssignment, BExAddInTexts.DeleteAssignmentOfQueryView)
    End Sub

    Private Sub btnTechnicalNames_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.MouseHover
        If BExConnect.DisplayTechnicalNames Then
            ttpBExChangeDataProvider.SetToolTip(btnTechnicalNames, BExAddInTexts.DoNotDisplayTechnicalNames)
        Else
            ttpBExChangeDataProvider.SetToolTip(btnTechnicalNames, BExAddInTexts.DisplayTechnicalNames)
        End If
    End Sub

    Private Sub tbxDataProviderName_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles tbxDataProviderName.MouseHover
        ' The full text is shown as a tooltip, so long names that do not fit in the box can still
        ' be read.
        ttpBExChangeDataProvider.SetToolTip(tbxDataProviderName, tbxDataProviderName.Text)
    End Sub

    Private Sub tbxInfoCube_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles tbxInfoCube.MouseHover
        ttpBExChangeDataProvider.SetToolTip(tbxInfoCube, tbxInfoCube.Text)
    End Sub

    Private Sub tbxQueryView_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles tbxQueryView.MouseHover
        ttpBExChangeDataProvider.SetToolTip(tbxQueryView, tbxQueryView.Text)
    End Sub

#End Region

#Region "OnIconMouseUp"
    ''' <summary>
    ''' Forwards only left-button releases to the matching click handler, so the icon acts like its
    ''' button.
    ''' </summary>
    Private Sub pcbAssignQuery_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            btnAssignQuery_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Same forwarding as above for deleting the assignment.
    ''' </summary>
    Private Sub pcbDeleteAssignment_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            btnDeleteAssignment_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Same forwarding as above for toggling technical names.
    ''' </summary>
    Private Sub pcbTechnicalNames_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            btnTechnicalNames_Click(sender, e)
        End If
    End Sub

#End Region

End Class
