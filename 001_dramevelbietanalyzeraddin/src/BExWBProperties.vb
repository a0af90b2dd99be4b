' Workbook settings dialog that loads the application's stored properties into tabbed controls,
' lets the user edit them, and writes them back when OK is pressed. The public constructor chains
' to the private one, which runs InitializeComponent and Init for texts, icons, accessibility and
' help; only after that is pApplication assigned and SetProperties fills every tab from it.
' btnOk_Click checks the password pair, calls ApplyProperties and, for workbooks loaded from the
' server, sends a changed description to the backend. The order of data providers is held in
' pDataProvidersList, a map from name to position. The move buttons and drag-and-drop rebuild that
' map from the list box, and TransferDPPositionsToModel writes it onto the provider objects before
' create, delete and apply. The shared psStyleRange maps style names to cell ranges on the
' "BExStyles" sheet, which is used for the style list and for editing styles by double-click.
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.BExOpenSaveServices

<System.CLSCompliant(False)> _
Partial Public Class BExWBProperties
    Inherits Form

#Region "Private Class DataProviderMenuItem"

    ''' <summary>
    ''' Helper class for ContextMenu Items; holds a reference to the Dataprovider and a BExCommand
    ''' </summary>
    ''' <remarks></remarks>
    Private Class DataProviderMenuItem
        Inherits MenuItem

        ''' <summary>
        ''' Commands a context menu entry can carry; ctmWorkbookSettings_MenuItemClick dispatches on
        ''' this value to decide what the click does.
        ''' </summary>
        Enum BExCommand
            Properties
            LocalQueryProperties
            Delete
            Copy
        End Enum

        ''' <summary>
        ''' Stores the data provider and the command on the item so one shared click handler can
        ''' serve every entry; the text goes to MenuItem for display.
        ''' </summary>
        Sub New(ByVal iDataProvider As BExDataProvider, ByVal iCommand As BExCommand, ByVal iText As String)
            MyBase.New(iText)
            pDataProvider = iDataProvider
            pCommand = iCommand
        End Sub

        ''' <summary>
        ''' Taken from lbxDataProvider.SelectedValue when the menu pops up, so it can be Nothing if
        ''' no row is bound.
        ''' </summary>
        Public pDataProvider As BExDataProvider
        Public pCommand As BExCommand

    End Class

#End Region ' Private Class DataProviderMenuItem


#Region "Private Class DragContext"

    ''' <summary>
    ''' Helper class for the Drag&Drop context handling
    ''' </summary>
    ''' <remarks></remarks>
    Private Class DragContext
        ''' <summary>
        ''' List box where the drag began; at drop its Name is compared with the target's to decide
        ''' whether the moved row is selected again.
        ''' </summary>
        Public ListBox As ListBox
        ''' <summary>
        ''' DataRow behind the dragged entry, taken from the DataRowView that the bound list box
        ''' holds as its item.
        ''' </summary>
        Public DataProvider As DataRow
        ''' <summary>
        ''' Source row index computed from the mouse position when the drag starts; a value of -1
        ''' stops the drag before DoDragDrop is called.
        ''' </summary>
        Public Index As Integer
    End Class

#End Region ' Private Class DragContext


#Region "Constants"

    ''' <summary>
    ''' Prefix of the theme name suggested in btnThemeNew_Click, followed there by a generated GUID.
    ''' </summary>
    Private Const cPrefix As String = "BEX_"
    ''' <summary>
    ''' Column names of the DataTables bound to the list and drop-down controls: Name serves as
    ''' ValueMember for the transfer mode, theme and style lists.
    ''' </summary>
    Private Const cColumnName As String = "Name"
    ''' <summary>
    ''' Text is the DisplayMember of the transfer mode and data provider lists.
    ''' </summary>
    Private Const cColumnText As String = "Text"
    ''' <summary>
    ''' Holds the BExDataProvider object itself, so SelectedValue on lbxDataProvider returns the
    ''' provider and not a string; it is the second column, index 1.
    ''' </summary>
    Private Const cColumnDataProvider As String = "DataProvider"

#End Region 'Konstanten

#Region "Shared Members"

    ''' <summary>
    ''' Mapping of styles to cell ranges for the temporary marking of cells with styles of themes
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared psStyleRange As IDictionary

#End Region ' Shared Members


#Region "Private Members"

    ''' <summary>
    ''' Application whose properties the dialog edits; it is still Nothing while InitializeComponent
    ''' and Init run, because the public constructor assigns it afterwards.
    ''' </summary>
    Private pApplication As BExExcelApplication
    Private pStyleSheetShown As Boolean
    ''' <summary>
    ''' Name of the data provider chosen as parent for variable variants;
    ''' drdnVariantDataprovider_TextChanged keeps it in step with the drop-down, and ApplyProperties
    ''' checks that the provider still exists.
    ''' </summary>
    Private pVariantDataProvider As String

    ''' <summary>
    ''' Set by a single left click and cleared by the first MouseMove that reads it, so one mouse
    ''' press starts at most one drag; the move buttons also clear it.
    ''' </summary>
    Private pDragStart As Boolean

    ''' <summary>
    ''' Hashtable to store the data provider - positions
    ''' </summary>
    ''' <remarks></remarks>
    Private pDataProvidersList As New Hashtable

#End Region

#Region "Constructor"

    ''' <summary>
    ''' special initialisation of the static members
    ''' </summary>
    ''' <remarks></remarks>
    Shared Sub New()
        ' Capacity 25 matches the 25 entries added below. Each value is an A1 range list that may
        ' span several areas, such as "E9,E12". A duplicate key would make Add throw during type
        ' initialisation.
        psStyleRange = New Hashtable(25)
        psStyleRange.Add("SAPBEXtitle", "D5:E5")
        psStyleRange.Add("SAPBEXheaderText", "D6:D7")
        psStyleRange.Add("SAPBEXheaderItem", "E6:E7")
        psStyleRange.Add("SAPBEXchaText", "D9:D12,D14:E15")
        psStyleRange.Add("SAPBEXfilterItem", "E9,E12")
        psStyleRange.Add("SAPBEXfilterDrill", "E10:E11")
        psStyleRange.Add("SAPBEXstdItem", "F14:H14,D16:D34,E16:E18,E20:E23,E25:E28,E30:E33")
        psStyleRange.Add("SAPBEXformats", "F15:H15")
        psStyleRange.Add("SAPBEXaggItem", "E19,E24,E29,E34,D36:E36")
        psStyleRange.Add("SAPBEXresItem", "D35:E35")
        psStyleRange.Add("SAPBEXstdData", "F16:F18,G17:G18,F20,G20:G23,F22:F23,F25,F26:G28,F30:G33")
        psStyleRange.Add("SAPBEXundefined", "G16")
        psStyleRange.Add("SAPBEXexcBad7", "F19")
        psStyleRange.Add("SAPBEXexcBad8", "F21")
        psStyleRange.Add("SAPBEXaggData", "G19,F24:G24,F34:G34,F36:G36")
        psStyleRange.Add("SAPBEXresData", "F35:G35")
        psStyleRange.Add("SAPBEXresDataEmph", "H35")
        psStyleRange.Add("SAPBEXaggDataEmph", "H24,H29,H36")
        psStyleRange.Add("SAPBEXexcCritical4", "F29")
        psStyleRange.Add("SAPBEXexcCritical5", "H19")
        psStyleRange.Add("SAPBEXexcCritical6", "H21")
        psStyleRange.Add("SAPBEXexcGood1", "G25")
        psStyleRange.Add("SAPBEXexcGood2", "G29")
        psStyleRange.Add("SAPBEXexcGood3", "H32")
        psStyleRange.Add("SAPBEXexcBad9", "H34")
    End Sub

    ''' <summary>
    ''' Private constructor - needed for designer support
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()
        InitializeComponent()
        ' Init only touches controls and shared texts, never pApplication, which is not yet
        ' assigned when this constructor runs.
        Init()
    End Sub

    ''' <summary>
    ''' Constructor for creating the Workbook Properties
    ''' </summary>
    ''' <param name="iApplication">BExExcelApplication</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal iApplication As BExExcelApplication)
        ' Runs InitializeComponent and Init first; pApplication must be set before SetProperties,
        ' because every SetPropertiesTab method reads it.
        Me.New()
        pApplication = iApplication

        SetProperties()
    End Sub

#End Region 'Constructor

#Region "Private Methods"

    ''' <summary>
    ''' Copies the control state into pApplication.Properties; btnOk_Click calls it only after
    ''' IsPasswordOK has passed, and Cancel never calls it.
    ''' </summary>
    Private Sub ApplyProperties()
        pApplication.Properties.ProcessVariableOnRefresh = cbxProcessVariableOnRefresh.Checked
        pApplication.Properties.ProtectWB = cbxProtectWorkbook.Checked
        pApplication.Properties.Password = tbxPassword.Text
        pApplication.Properties.RefreshWBOnOpen = cbxRefreshWorkbookOnOpen.Checked
        pApplication.Properties.NotExistsValue = tbxNotExists.Text
        pApplication.Properties.NotUniqueValue = tbxNotUnique.Text
        pApplication.Properties.MeltVariables = cbxMeltVariables.Checked
        pApplication.Properties.AllowDragAndDrop = cbxAllowDragAndDrop.Checked
        pApplication.Properties.OptimizeForLargeWorkbook = cbxOptLrgWB.Checked

        ' When the empty first row is selected, its value "" is written, which clears the theme;
        ' with no selection the stored theme is left as it was.
        If Not lbxTheme.SelectedValue Is Nothing Then
            pApplication.Properties.Theme = CType(lbxTheme.SelectedValue, String)
        End If
        ' The three theme radio buttons are checked in turn; if none of them is checked,
        ' StyleUpdateMode keeps its previous value.
        If rbThemeAddNewStyles.Checked Then
            pApplication.Properties.StyleUpdateMode = BExApplicationProperties.BExStyleUpdateMode.ThemeNewStylesOnly
        End If
        If rbThemeInactive.Checked Then
            pApplication.Properties.StyleUpdateMode = BExApplicationProperties.BExStyleUpdateMode.ThemeInactive
        End If
        If rbThemeUpdateAlways.Checked Then
            pApplication.Properties.StyleUpdateMode = BExApplicationProperties.BExStyleUpdateMode.ThemeTemporaryStyles
        End If

        ' The macro name is always kept in exactly one of the two properties. With text "M1" and
        ' no-exit selected, ExitMacroOnRefresh becomes "" and the deactivated property becomes
        ' "M1", so SetPropertiesTabExits can show it again later.
        If rbRefreshExit.Checked Then
            pApplication.Properties.ExitMacroOnRefresh = tbxRefreshMacro.Text
            pApplication.Properties.ExitMacroOnRefreshDeactivated = ""
        Else
            pApplication.Properties.ExitMacroOnRefresh = ""
            pApplication.Properties.ExitMacroOnRefreshDeactivated = tbxRefreshMacro.Text
        End If
        ' The application mode is forced to XL no matter what the controls show.
        pApplication.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.XL

        ' SelectedValue comes from the Name column of the transfer mode table built in
        ' SetPropertiesTabGeneral and is converted back to the enum.
        pApplication.Properties.TransferMode = CType(drdnTransferMode.SelectedValue, BExApplication.BExTransferMode)
        pApplication.UseCompression = cbxUseCompression.Checked

        ' The single refresh flag is written only when the server supports it; otherwise the
        ' stored value stays untouched, matching the disabled checkbox on the General tab.
        If BExUtil.CheckServerSingleDPRefresh Then

            pApplication.Properties.SupportSingleDataProviderRefresh = cbxSupportSingleDPRefresh.Checked
        End If
        pApplication.Properties.UseOptimizeStorage = cbxUseOptimizeStorage.Checked

        ' Positions reach the model only when sorting is active; without it the move buttons stay
        ' hidden and drag-and-drop handlers return at once, so the order cannot change.
        If (BExUtil.isActiveANA_ALLOW_DP_SORT) Then
            TransferDPPositionsToModel()
        End If

        ' Workbook mode uses the workbook's own id as parent value. Data provider mode uses the
        ' chosen name only if that provider still exists, since it may have been deleted on the
        ' data provider tab. Automatic mode clears the value.
        If (rbVariantWorkbookID.Checked) Then
            pApplication.Properties.ParentMode = BExApplicationProperties.BExParentMode.WORKBOOKID
            pApplication.Properties.ParentValue = pApplication.Properties.WorkbookId
        ElseIf (rbVariantDataprovider.Checked) Then
            pApplication.Properties.ParentMode = BExApplicationProperties.BExParentMode.DATAPROVIDER
            If pApplication.DataProviders.Item(Me.pVariantDataProvider) Is Nothing Then
                'dataprovider parent mode but no dataprovider - empty parent value
                pApplication.Properties.ParentValue = ""
            Else
                pApplication.Properties.ParentValue = Me.pVariantDataProvider
            End If
        Else
            pApplication.Properties.ParentMode = BExApplicationProperties.BExParentMode.AUTOMATIC
            pApplication.Properties.ParentValue = ""
        End If
    End Sub

    Private Sub GetProperties(ByVal iParameter As BExParameter)

    End Sub

    ''' <summary>
    ''' Fills all tabs from pApplication. The macro button text depends on the three-state
    ''' HasMacrosAttached and overwrites the default text set by InitTexts; SetToolTips runs last so
    ''' the tooltips see the final control state.
    ''' </summary>
    Private Sub SetProperties()

        tbxWorkbookID.Text = pApplication.Properties.WorkbookId
        Select Case pApplication.HasMacrosAttached
            Case BExExcelApplication.BExHasMacrosAttached.False
                btnRemoveMacros.Text = BExAddInTexts.AttachMacros
            Case BExExcelApplication.BExHasMacrosAttached.NoAccessToProject
                btnRemoveMacros.Text = BExAddInTexts.NoMacroAccess
            Case BExExcelApplication.BExHasMacrosAttached.True
                btnRemoveMacros.Text = BExAddInTexts.DeleteMacros
        End Select

        SetPropertiesTabGeneral()

        SetPropertiesTabDataProvider()

        SetPropertiesTabVariables()

        SetPropertiesTabThemes()

        SetPropertiesTabItems()

        SetPropertiesTabExits()

        ' Calls the hover handlers directly so the tooltips exist before the user first hovers
        ' over a control.
        SetToolTips()

    End Sub

    Private Sub Init()
        InitAccessibility()
        InitHelpInfo()
        InitIcons()
        InitTexts()
    End Sub

    ''' <summary>
    ''' The four move buttons are made visible and given accessible names only when data provider
    ''' sorting is active; otherwise they keep their designer state.
    ''' </summary>
    Private Sub InitAccessibility()
        If (BExUtil.isActiveANA_ALLOW_DP_SORT) Then
            btnMoveUp.Visible = True
            btnMoveUpTotal.Visible = True
            btnMoveDown.Visible = True
            btnMoveDownTotal.Visible = True
            btnMoveUp.AccessibleName = BExAddInTexts.MoveSelectedDataProviderUpOnePosition
            btnMoveUpTotal.AccessibleName = BExAddInTexts.MoveSelectedDataProviderToTop
            btnMoveDown.AccessibleName = BExAddInTexts.MoveSelectedDataProviderDownOnePosition
            btnMoveDownTotal.AccessibleName = BExAddInTexts.MoveSelectedDataProviderToBottom
        End If
    End Sub


    ''' <summary>
    ''' The help namespace is set only while a backend connection exists; without one, the help
    ''' provider has no namespace assigned.
    ''' </summary>
    Private Sub InitHelpInfo()
        If CommunicationFactory.Connected Then
            hlpWorkbook.HelpNamespace = BExURLServices.GetDocuUrl(BExURLServices.BExTopic.Workbook, "", Nothing)
            hlpWorkbook.SetHelpNavigator(Me, HelpNavigator.Index)
        End If
    End Sub

    ''' <summary>
    ''' Every button here uses the same shared small image list, so an icon index must refer to that
    ''' list.
    ''' </summary>
    Private Sub InitIcons()
        btnDataProviderCreate.ImageList = BExSharedImageList.SmallImageList
        btnDataProviderCreate.ImageIndex = BExSharedImageList.BExSharedImageListIconIndex.Create

        btnDataProviderDelete.ImageList = BExSharedImageList.SmallImageList
        btnDataProviderDelete.ImageIndex = BExSharedImageList.BExSharedImageListIconIndex.Delete

        btnItemDelete.ImageList = BExSharedImageList.SmallImageList
        btnItemDelete.ImageIndex = BExSharedImageList.BExSharedImageListIconIndex.Delete

        btnMoveUp.ImageList = BExSharedImageList.SmallImageList
        btnMoveUp.ImageIndex = BExSharedImageList.BExSharedImageListIconIndex.ArrowUp

        btnMoveDown.ImageList = BExSharedImageList.SmallImageList
        btnMoveDown.ImageIndex = BExSharedImageList.BExSharedImageListIconIndex.ArrowDown

        btnMoveUpTotal.ImageList = BExSharedImageList.SmallImageList
        btnMoveUpTotal.ImageIndex = BExSharedImageList.BExSharedImageListIconIndex.ArrowUpTotal

        btnMoveDownTotal.ImageList = BExSharedImageList.SmallImageList
        btnMoveDownTotal.ImageIndex = BExSharedImageList.BExSharedImageListIconIndex.ArrowDownTotal
    End Sub


    ''' <summary>
    ''' The two value text boxes get the label texts as defaults here; SetPropertiesTabGeneral later
    ''' overwrites them with the stored values.
    ''' </summary>
    Private Sub InitTexts()
        Text = BExAddInTexts.WorkbookSettings
        lblWorkbookID.Text = BExAddInTexts.WorkbookName
        btnCancel.Text = BExAddInTexts.Cancel
        btnOk.Text = BExAddInTexts.Ok
        btnRemoveMacros.Text = BExAddInTexts.DeleteMacros
        tabGeneral.Text = BExAddInTexts.General
        tabDataProvider.Text = BExAddInTexts.DataProviders
        tabVariables.Text = BExAddInTexts.TabVariables
        tabThemes.Text = BExAddInTexts.Themes
        tabItems.Text = BExAddInTexts.Items
        cbxRefreshWorkbookOnOpen.Text = BExAddInTexts.RefreshWorkbookOnOpen
        cbxOptLrgWB.Text = BExAddInTexts.OptimizeForLargeWorkbook

        cbxAllowDragAndDrop.Text = BExAddInTexts.AllowDragAndDrop
        lblNotExists.Text = BExAddInTexts.NotExistsValue
        tbxNotExists.Text = BExAddInTexts.NotExistsValue
        lblNotUnique.Text = BExAddInTexts.NotUniqueValue
        tbxNotUnique.Text = BExAddInTexts.NotUniqueValue
        cbxSupportSingleDPRefresh.Text = BExAddInTexts.SupportSingleDataProviderRefresh
        cbxUseCompression.Text = BExAddInTexts.UseCompressionWhenStoringTheWorkbook
        cbxUseOptimizeStorage.Text = BExAddInTexts.UseOptimizeStorage
        cbxProtectWorkbook.Text = BExAddInTexts.ProtectWorkbook
        lblPassword.Text = BExAddInTexts.Password
        lblConfirmPassword.Text = BExAddInTexts.ConfirmPassword
        lblWorkbookDescription.Text = BExAddInTexts.WorkbookDescription

        btnDataProviderCreate.Text = BExAddInTexts.Create
        btnDataProviderDelete.Text = BExAddInTexts.Delete
        btnDataProviderProperties.Text = BExAddInTexts.Properties
        cbxProcessVariableOnRefresh.Text = BExAddInTexts.ProcessVariablesOnRefresh
        cbxMeltVariables.Text = BExAddInTexts.DisplaySameVariableOnlyOnce
        gbxParentVariant.Text = BExAddInTexts.ParentForVariableVariants
        rbVariantWorkbookID.Text = BExAddInTexts.WorkbookName
        rbVariantAuto.Text = BExAddInTexts.VariantAutomatic
        rbVariantDataprovider.Text = BExAddInTexts.VariantDataprovider
        btnThemeNew.Text = BExAddInTexts.[New]
        btnThemeDelete.Text = BExAddInTexts.Delete
        btnThemeApply.Text = BExAddInTexts.Apply
        btnThemeSave.Text = BExAddInTexts.Save
        rbThemeAddNewStyles.Text = BExAddInTexts.ApplyNewStyles
        rbThemeUpdateAlways.Text = BExAddInTexts.ReapplyThemeBeforeRendering
        rbThemeInactive.Text = BExAddInTexts.DonotUseATheme
        lblStyles.Text = BExAddInTexts.Styles
        btnStyleColours.Text = BExAddInTexts.Colors

        btnItemDelete.Text = BExAddInTexts.Delete
        btnItemProperties.Text = BExAddInTexts.Properties

        rbNoExit.Text = BExAddInTexts.NoMacrosInvokedOnRefresh
        rbRefreshExit.Text = BExAddInTexts.InvokeMacroOnRefresh
    End Sub

    Private Sub InitToolTips()
        ttpWorkbookProperties.SetToolTip(Me, Text)
        ttpWorkbookProperties.SetToolTip(btnMoveUp, BExAddInTexts.MoveSelectedDataProviderUpOnePosition)
        ttpWorkbookProperties.SetToolTip(btnMoveUpTotal, BExAddInTexts.MoveSelectedDataProviderToTop)
        ttpWorkbookProperties.SetToolTip(btnMoveDown, BExAddInTexts.MoveSelectedDataProviderDownOnePosition)
        ttpWorkbookProperties.SetToolTip(btnMoveDownTotal, BExAddInTexts.MoveSelectedDataProviderToBottom)

    End Sub

    ''' <summary>
    ''' Order matters: current dialog positions go to the model first so the remaining providers
    ''' keep the user's order, then the provider is removed, the list is rebuilt, and the position
    ''' map is rebuilt from the list so the removed name no longer appears in later transfers.
    ''' </summary>
    Private Sub ProcessDeleteDataProvider()
        Dim lDataProvider As BExDataProvider
        Dim lDataProviders As BExDataProviders

        ' Shared by the Delete button and the Delete entry of the context menu; both act on the
        ' current selection of lbxDataProvider.
        lDataProvider = CType(lbxDataProvider.SelectedValue, BExDataProvider)
        lDataProviders = pApplication.DataProviders

        Me.TransferDPPositionsToModel()
        pApplication.DataProviders.Remove(lDataProvider.Name)
        Me.SetPropertiesTabDataProvider()

        Me.SetDataProvidersPosition()

    End Sub

    ''' <summary>
    ''' <para>
    ''' Checks the entries of the password fields</para>
    ''' </summary>
    ''' <returns>
    ''' True if both entries are the same</returns>
    ''' <remarks></remarks>
    Private Function IsPasswordOK() As Boolean
        ' When protection is off, the password fields are ignored and the result is True; a
        ' mismatch shows a message and makes btnOk_Click return without applying anything.
        If cbxProtectWorkbook.Checked Then
            If tbxPassword.Text = tbxConfirmPassword.Text Then
                Return True
            Else
                MsgBox(BExAddInTexts.PasswordsDoNotMatch, MsgBoxStyle.Critical, BExAddInTexts.BusinessExplorer)
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds the bound table on each call and keeps the previous selection, clamped to the new
    ''' row count. Example: index 3 with 3 rows left after a delete becomes 2; with an empty table,
    ''' -1 first becomes 0 and then drops back to -1.
    ''' </summary>
    Private Sub SetPropertiesTabDataProvider()

        Dim lDataProvider As BExDataProvider
        Dim lDataProviders As List(Of BExDataProvider)
        Dim lDataProvidersTable As DataTable
        Dim lRow As DataRow
        Dim lIndex As Integer

        ' Read before rebinding, because assigning a new DataSource resets the selection.
        lIndex = lbxDataProvider.SelectedIndex

        lDataProvidersTable = New DataTable
        lDataProvidersTable.Columns.Add(cColumnText).DataType = GetType(String)
        lDataProvidersTable.Columns.Add(cColumnDataProvider).DataType = GetType(BExDataProvider)

        ' The list is filled in Position order, so the list box order mirrors the model positions
        ' at the time of the call.
        lDataProviders = pApplication.DataProviders.GetDataProvidersSortedByPosition

        For Each lDataProvider In lDataProviders
            lRow = lDataProvidersTable.NewRow
            lRow.Item(cColumnText) = lDataProvider.Name
            ' Display text takes the form "Name (TechName) ", including the trailing space.
            lRow.Item(cColumnText) = lRow.Item(cColumnText) & " (" & lDataProvider.QueryDescription.ObjTechName & ") "
            lRow.Item(cColumnDataProvider) = lDataProvider
            lDataProvidersTable.Rows.Add(lRow)

            ' save the current position of the DP to the Hashtable
            If Not Me.pDataProvidersList.Contains(lDataProvider.Name) Then
                ' Only names not yet in the map are added, so positions already there, including
                ' unsaved moves, are not overwritten by the model's values.
                Me.pDataProvidersList.Add(lDataProvider.Name, lDataProvider.Position)
            End If
        Next

        ' Binding with these members makes SelectedValue return the BExDataProvider object, which
        ' the handlers cast directly.
        lbxDataProvider.DataSource = lDataProvidersTable
        lbxDataProvider.DisplayMember = cColumnText
        lbxDataProvider.ValueMember = cColumnDataProvider
        ' Both buttons start disabled and are enabled again below only when a row ends up
        ' selected.
        btnDataProviderDelete.Enabled = False
        btnDataProviderProperties.Enabled = False
        If lIndex = -1 Then
            lIndex = 0
        End If
        If lIndex >= lDataProvidersTable.Rows.Count Then
            lIndex = lDataProvidersTable.Rows.Count - 1
        End If

        lbxDataProvider.SelectedIndex = lIndex

        'disable delete button if the created Dp, that is in the list is not saved into the BW repository
        If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.standalone Then
            ' In this connection mode all three buttons are turned off after the generic enabling
            ' logic above has run.
            btnDataProviderDelete.Enabled = False
            btnDataProviderCreate.Enabled = False
            btnDataProviderProperties.Enabled = False
        End If

        If Not lbxDataProvider.SelectedItem Is Nothing Then
            Dim lSelectedDP As BExDataProvider
            lSelectedDP = CType(lbxDataProvider.SelectedValue, BExDataProvider)
            ' With the design mode option active, Properties is enabled for any selected provider;
            ' otherwise the variables must be submitted and the provider must be online.
            If (BExUtil.isActiveANA_DESIGNMODE_OPT) Then

                If Not lSelectedDP Is Nothing Then

                    btnDataProviderProperties.Enabled = True

                End If

            Else

                ' The outer And evaluates both sides, while the AndAlso keeps Online from being
                ' read when the provider is Nothing.
                If pApplication.VariableContainer.Submitted And (Not lSelectedDP Is Nothing AndAlso lSelectedDP.Online) Then
                    btnDataProviderProperties.Enabled = True
                End If
            End If
            btnDataProviderDelete.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' <para>
    ''' Set the positions of the data providers according to the position
    ''' of theirsentries in the listbox</para>
    ''' </summary>
    ''' <remarks>this should be called before positions in the dialog should be interpreted</remarks>
    Private Sub SetDataProvidersPosition()

        ' Rebuilds the map from the current list order, giving row i position i. Example: a list
        ' showing B, A, C yields B=0, A=1, C=2.
        Dim lDataProvider As BExDataProvider
        Dim lCount As Integer

        Me.pDataProvidersList.Clear()

        For lCount = 0 To lbxDataProvider.Items.Count - 1
            ' Each item is a DataRowView of the bound table, and index 1 is the DataProvider
            ' column added after Text.
            lDataProvider = lbxDataProvider.Items(lCount)(1)
            Me.pDataProvidersList.Add(lDataProvider.Name, lCount)
        Next

    End Sub

    ''' <summary>
    ''' <para>
    ''' Adjust the positions of the data providers in the model according to the
    ''' position in the hashtable</para>
    ''' </summary>
    ''' <remarks>this should be called before positions in the dialog should be interpreted</remarks>
    Private Sub TransferDPPositionsToModel()

        ' Writes the map positions onto the provider objects; each key must still name a provider
        ' in pApplication.DataProviders.
        Dim lKey As String
        Dim lDataProvider As BExDataProvider

        For Each lKey In Me.pDataProvidersList.Keys
            lDataProvider = pApplication.DataProviders.Item(lKey)
            lDataProvider.Position = CInt(Me.pDataProvidersList.Item(lKey))
        Next lKey

    End Sub

    ''' <summary>
    ''' When both stored macro names are empty, the text box keeps its current content and the exit
    ''' radio stays unchecked.
    ''' </summary>
    Private Sub SetPropertiesTabExits()
        If pApplication.Properties.ExitMacroOnRefreshDeactivated = "" And pApplication.Properties.ExitMacroOnRefresh = "" Then
            rbRefreshExit.Checked = False
            Return
        End If

        ' If both properties hold text, the deactivated value wins and the exit option is shown as
        ' off.
        If pApplication.Properties.ExitMacroOnRefreshDeactivated <> "" Then
            tbxRefreshMacro.Text = Trim(pApplication.Properties.ExitMacroOnRefreshDeactivated)
            rbRefreshExit.Checked = False
        Else
            tbxRefreshMacro.Text = Trim(pApplication.Properties.ExitMacroOnRefresh)
            rbRefreshExit.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' The order of these assignments matters, because setting Checked raises the change handlers
    ''' that make refresh-on-open and single data provider refresh exclude each other.
    ''' </summary>
    Private Sub SetPropertiesTabGeneral()
        cbxRefreshWorkbookOnOpen.Checked = pApplication.Properties.RefreshWBOnOpen
        cbxOptLrgWB.Checked = pApplication.Properties.OptimizeForLargeWorkbook
        cbxAllowDragAndDrop.Checked = pApplication.Properties.AllowDragAndDrop
        tbxNotExists.Text = pApplication.Properties.NotExistsValue
        tbxNotUnique.Text = pApplication.Properties.NotUniqueValue
        ' The checkbox is usable only when the server supports single refresh. If both options are
        ' stored as True, checking it at this point fires its handler, which unchecks
        ' refresh-on-open, so single refresh wins.
        cbxSupportSingleDPRefresh.Enabled = BExUtil.CheckServerSingleDPRefresh()

        If cbxSupportSingleDPRefresh.Enabled Then
            cbxSupportSingleDPRefresh.Checked = pApplication.Properties.SupportSingleDataProviderRefresh
        Else
            cbxSupportSingleDPRefresh.Checked = False
        End If

        ' The optimize storage option is hidden for the xls format; once it is on, the checkbox is
        ' locked checked, so it cannot be turned off from this dialog.
        If pApplication.IsXlsWorkbookFormat() = True Then
            cbxUseOptimizeStorage.Visible = False
        Else
            If pApplication.Properties.UseOptimizeStorage = True Then
                cbxUseOptimizeStorage.Checked = True
                cbxUseOptimizeStorage.Enabled = False
            Else
                cbxUseOptimizeStorage.Checked = pApplication.Properties.UseOptimizeStorage

            End If
        End If

        ' When compression is unsupported, the box is disabled and shown unchecked whatever the
        ' stored value is.
        cbxUseCompression.Checked = pApplication.UseCompression
        cbxUseCompression.Enabled = BExCompression.SupportsCompression
        If Not BExCompression.SupportsCompression Then
            cbxUseCompression.Checked = False
        End If

        'Drop Down List TransferMode
        Dim dataTable As DataTable
        Dim row As DataRow

        ' Three fixed rows pair each transfer mode value in the Name column with its label in the
        ' Text column.
        dataTable = New DataTable
        dataTable.Columns.Add(cColumnName).DataType = GetType(BExApplication.BExTransferMode)
        dataTable.Columns.Add(cColumnText).DataType = GetType(String)

        row = dataTable.NewRow
        row.Item(cColumnName) = BExApplication.BExTransferMode.Automatic
        row.Item(cColumnText) = BExAddInTexts.TranferBeforeNavigation
        dataTable.Rows.Add(row)
        row = dataTable.NewRow
        row.Item(cColumnName) = BExApplication.BExTransferMode.Ask
        row.Item(cColumnText) = BExAddInTexts.AskWehtherToTransferBeforeNavigation
        dataTable.Rows.Add(row)
        row = dataTable.NewRow
        row.Item(cColumnName) = BExApplication.BExTransferMode.Deactivated
        row.Item(cColumnText) = BExAddInTexts.DoNotTransferBeforeNavigation
        dataTable.Rows.Add(row)

        drdnTransferMode.DataSource = dataTable
        drdnTransferMode.DisplayMember = cColumnText
        drdnTransferMode.ValueMember = cColumnName
        ' The match is made against the Name column, which holds the transfer mode value.
        ' An enum column keeps its values as Integer under Mono, so the value is looked up as one.
        drdnTransferMode.SelectedValue = CInt(pApplication.Properties.TransferMode)

        ' The password group follows the checkbox here, and cbxProtectWorkbook_CheckedChanged
        ' keeps it in step afterwards.
        cbxProtectWorkbook.Checked = pApplication.Properties.ProtectWB
        If cbxProtectWorkbook.Checked Then
            gbxPassword.Enabled = True
        Else
            gbxPassword.Enabled = False
        End If

        ' The confirm field is filled with the same value so that an unchanged password passes
        ' IsPasswordOK.
        tbxPassword.Text = pApplication.Properties.Password
        tbxConfirmPassword.Text = pApplication.Properties.Password

        'set WorkbookTitle
        Try
            ' The description is editable only for server-loaded workbooks whose first window
            ' caption equals the description, or whose description is empty. Any exception, for
            ' example from reading the window, is traced and leaves the field unset.
            If ((pApplication.Workbook.Windows(1).Caption = pApplication.Description Or pApplication.Description = "") And pApplication.LoadedFromServer = True) Then
                tbxWorkbookDescription.ReadOnly = False
            Else
                tbxWorkbookDescription.ReadOnly = True
            End If
            tbxWorkbookDescription.Text = pApplication.Description
        Catch ex As Exception
            Trace.WriteLine("Error when getting WorkbookDescription")
        End Try

    End Sub

    ''' <summary>
    ''' Lists item names only; the buttons stay disabled until lbxItems_SelectedIndexChanged sees a
    ''' selection.
    ''' </summary>
    Private Sub SetPropertiesTabItems()
        Dim lItem As BExItem

        lbxItems.Items.Clear()
        For Each lItem In pApplication.Items
            lbxItems.Items.Add(lItem.Name)
        Next lItem
        btnItemDelete.Enabled = False
        btnItemProperties.Enabled = False
    End Sub

    ''' <summary>
    ''' Reloads the theme collection from the backend each time it is called, including after a
    ''' theme delete, so the list reflects the backend's state.
    ''' </summary>
    Private Sub SetPropertiesTabThemes()
        Dim lDataTable As DataTable
        Dim lRow As DataRow
        Dim lThemeName As String
        Dim lTheme As BExTheme
        Dim lStyle As Object

        BexThemes.LoadFromBackend()

        lDataTable = New DataTable
        lDataTable.Columns.Add(cColumnName).DataType = GetType(String)

        ' The first row holds an empty name, meaning no theme; selecting it disables apply and
        ' delete.
        lRow = lDataTable.NewRow
        lRow.Item(cColumnName) = ""
        lDataTable.Rows.Add(lRow)

        For Each lThemeName In BexThemes.Themes
            lTheme = BexThemes.Theme(lThemeName)
            lRow = lDataTable.NewRow
            lRow.Item(cColumnName) = lTheme.Name
            lDataTable.Rows.Add(lRow)
        Next

        lbxTheme.DataSource = lDataTable
        lbxTheme.DisplayMember = cColumnName
        lbxTheme.ValueMember = cColumnName
        If Not pApplication.Properties.Theme Is Nothing Then
            lbxTheme.SelectedValue = pApplication.Properties.Theme
        End If
        ' If no theme matched and the stored theme is empty too, the empty row is selected
        ' explicitly.
        If CStr(lbxTheme.SelectedValue) = "" Then
            If pApplication.Properties.Theme = "" Then
                lbxTheme.SelectedValue = ""
            End If
        End If

        If CStr(lbxTheme.SelectedValue) = "" Then
            btnThemeApply.Enabled = False
            btnThemeDelete.Enabled = False
        End If

        ' Only one radio button is checked, chosen from the stored update mode; ApplyProperties
        ' reads them back in the same way.
        Select Case pApplication.Properties.StyleUpdateMode
            Case BExApplicationProperties.BExStyleUpdateMode.ThemeNewStylesOnly
                rbThemeAddNewStyles.Checked = True
            Case BExApplicationProperties.BExStyleUpdateMode.ThemeTemporaryStyles
                rbThemeUpdateAlways.Checked = True
            Case BExApplicationProperties.BExStyleUpdateMode.ThemeInactive
                rbThemeInactive.Checked = True
        End Select

        ' Without authorization, apply, delete and save stay disabled whatever the selection is.
        If Not BexThemes.Authorized Then
            btnThemeApply.Enabled = False
            btnThemeDelete.Enabled = False
            btnThemeSave.Enabled = False
        End If

        ' Only workbook styles whose names are keys of psStyleRange are listed, so a double-click
        ' in lbxStyles always finds a range to select.
        lDataTable = New DataTable
        lDataTable.Columns.Add(cColumnName).DataType = GetType(String)

        For Each lStyle In pApplication.Workbook.Styles
            lRow = lDataTable.NewRow
            ' lStyle is a late-bound COM object, so the Name property is resolved at run time and
            ' the casing of NAme does not matter.
            lRow.Item(cColumnName) = lStyle.NAme
            If psStyleRange.Contains(lRow.Item(cColumnName)) Then
                lDataTable.Rows.Add(lRow)
            End If
        Next

        lbxStyles.DataSource = lDataTable
        lbxStyles.DisplayMember = cColumnName
        lbxStyles.ValueMember = cColumnName

        ' The connection mode decides the theme buttons: in active mode New depends on support for
        ' the theme object type, in standalone mode New and Save are off, and otherwise New is on
        ' and Save follows authorization.
        If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.active Then
            If Not CommunicationFactory.SAPConnection.IsTlogoSupported("THEM") Then ' Theme Tlogo not supported in URL mode
                btnThemeNew.Enabled = False
            End If
        ElseIf CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.standalone Then
            btnThemeNew.Enabled = False
            btnThemeSave.Enabled = False
        Else
            btnThemeNew.Enabled = True
            btnThemeSave.Enabled = BexThemes.Authorized
        End If
    End Sub

    ''' <summary>
    ''' The parent name is reset first and filled only in data provider mode; the drop-down is then
    ''' refilled, and the radio handler is called once so the drop-down's enabled state matches the
    ''' checked button.
    ''' </summary>
    Private Sub SetPropertiesTabVariables()

        cbxProcessVariableOnRefresh.Checked = pApplication.Properties.ProcessVariableOnRefresh
        cbxMeltVariables.Checked = pApplication.Properties.MeltVariables

        Me.pVariantDataProvider = ""
        Select Case pApplication.Properties.ParentMode
            Case BExApplicationProperties.BExParentMode.DATAPROVIDER
                rbVariantDataprovider.Checked = True
                Me.pVariantDataProvider = pApplication.Properties.ParentValue
            Case BExApplicationProperties.BExParentMode.WORKBOOKID
                rbVariantWorkbookID.Checked = True
            Case Else
                rbVariantAuto.Checked = True
        End Select
        drdnVariantDataprovider_Refresh()
        rbVariant_CheckedChanged(Me, Nothing)
    End Sub


    Private Sub SetToolTips()
        btnRemoveMacros_MouseHover(Me, Nothing)
        btnThemeApply_MouseHover(Me, Nothing)
        btnThemeDelete_MouseHover(Me, Nothing)
        btnThemeNew_MouseHover(Me, Nothing)
        btnThemeSave_MouseHover(Me, Nothing)
        rbVariantAuto_MouseHover(Me, Nothing)
        rbVariantDataprovider_MouseHover(Me, Nothing)
        rbVariantWorkbookID_MouseHover(Me, Nothing)
    End Sub

#End Region 'Methoden

#Region "Event handlers"

    ''' <summary>
    ''' If the workbook password check fails, DialogResult is set to Abort, which closes the modal
    ''' dialog before the user can see the settings.
    ''' </summary>
    Private Sub BExWBProperties_Load(ByVal iSender As Object, ByVal iEventArgs As EventArgs) Handles Me.Load
        If pApplication.CheckAndProcessPasswordValidation Then
            'Do nothing - Password was correct
        Else
            'Password wrong
            Me.DialogResult = DialogResult.Abort
        End If

    End Sub

    ''' <summary>
    ''' Hides the style sample sheet that a style double-click may have shown; a COMException, as
    ''' when the sheet does not exist, is ignored. Changes already written by the exit radio
    ''' handlers are not reverted here.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnCancel.Click
        Try
            pApplication.Workbook.Sheets("BExStyles").Visible = False
        Catch exc As COMException

        End Try

        Close()
    End Sub


    ''' <summary>
    ''' Positions go to the model first so creation sees the current order. A lost connection hides
    ''' the dialog. The list is rebuilt in any case, and the last row is selected only when a
    ''' provider was returned.
    ''' </summary>
    Private Sub btnDataProviderCreate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDataProviderCreate.Click
        Dim lDataProvider As BExDataProvider = Nothing
        Dim lObjectInfo As New OSObjectInformation
        Try
            Me.TransferDPPositionsToModel()
            lDataProvider = BexCreateDataprovider.CreateNewDataProvider(Me, pApplication, "", lObjectInfo)
        Catch ex As BExApplication.BExConnectionLostException
            Me.Hide()
        End Try

        Me.SetPropertiesTabDataProvider()

        If Not lDataProvider Is Nothing Then
            lbxDataProvider.SelectedIndex = lbxDataProvider.Items.Count - 1
        End If

    End Sub

    Private Sub btnDataProviderDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDataProviderDelete.Click
        Me.ProcessDeleteDataProvider()
    End Sub

    ''' <summary>
    ''' The current view or query is recorded in the object info before the change dialog runs; the
    ''' list is rebuilt only if the technical name afterwards differs from the recorded one.
    ''' </summary>
    Private Sub btnDataProviderProperties_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnDataProviderProperties.Click
        Dim lSelectedDP As BExDataProvider = CType(lbxDataProvider.SelectedValue, BExDataProvider)
        Dim lObjectInfo As New OSObjectInformation
        ' keep the name of the old assigned query, compare it with new one after change dialog
        If lSelectedDP.AssignmentType = BExDataProvider.BExAssignmentType.View Then
            lObjectInfo.ObjText = lSelectedDP.ViewText
            lObjectInfo.ObjType = common.BExObjects.BExObjectType.View
            lObjectInfo.ObjTechName = lSelectedDP.View
        Else
            lObjectInfo.ObjText = lSelectedDP.Query
            lObjectInfo.ObjType = common.BExObjects.BExObjectType.Query
            lObjectInfo.ObjTechName = lSelectedDP.Query
        End If

        Dim lOldAssignedObjectName As String = lObjectInfo.ObjTechName
        BexChangeDataProvider.ChangeDataProvider(Me, pApplication, lSelectedDP.Name, lObjectInfo)
        ' If the Query was changed, update list
        If lOldAssignedObjectName <> lObjectInfo.ObjTechName Then
            Me.SetPropertiesTabDataProvider()
        End If

    End Sub


    ''' <summary>
    ''' The item is looked up by the name shown in the list; the data provider list is rebuilt
    ''' afterwards so it reflects any change made in the item dialog.
    ''' </summary>
    Private Sub btnItemProperties_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnItemProperties.Click
        Dim lItem As BExItem

        lItem = pApplication.Items(CStr(lbxItems.SelectedItem))
        lItem.PropertiesDialog(False)

        SetPropertiesTabDataProvider()

    End Sub

    ''' <summary>
    ''' Deletes by the displayed name, then rebuilds both the item tab and the data provider tab.
    ''' </summary>
    Private Sub btnItemDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnItemDelete.Click
        pApplication.Items.Delete(CStr(lbxItems.SelectedItem))
        SetPropertiesTabItems()
        SetPropertiesTabDataProvider()

    End Sub

    ''' <summary>
    ''' Each move button clears a pending drag, moves the selected entry, and rebuilds the position
    ''' map; the model itself is updated only when apply, create or delete calls
    ''' TransferDPPositionsToModel.
    ''' </summary>
    Private Sub btnMoveDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveDown.Click

        lbxDataProvider_DragDropCancel()
        HelperListBox.MoveSelectedEntryDown(lbxDataProvider)
        SetDataProvidersPosition()

    End Sub

    Private Sub btnMoveUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveUp.Click

        lbxDataProvider_DragDropCancel()
        HelperListBox.MoveSelectedEntryUp(lbxDataProvider)
        SetDataProvidersPosition()

    End Sub

    Private Sub btnMoveUpTotal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveUpTotal.Click

        lbxDataProvider_DragDropCancel()
        HelperListBox.MoveSelectedEntryToTop(lbxDataProvider)
        SetDataProvidersPosition()

    End Sub

    Private Sub btnMoveDownTotal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveDownTotal.Click

        lbxDataProvider_DragDropCancel()
        HelperListBox.MoveSelectedEntryToBottom(lbxDataProvider)
        SetDataProvidersPosition()

    End Sub


    ''' <summary>
    ''' Hides the style sheet, validates the password pair, applies all properties, and only then
    ''' handles a description change on the server before closing.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnOk.Click
        Dim lParameter As New BExParameter
        Dim lOutTable As String = ""
        Dim lRetCode As String = ""
        Dim lExportTab As String = ""
        Dim lDoc() As Byte = {0}
        Dim lErrorMessage As String = ""
        Dim lMessages As RSR_XLS_RFC.BICS_PROV_T_MESSAGE = New RSR_XLS_RFC.BICS_PROV_T_MESSAGE

        Try
            pApplication.Workbook.Sheets("BExStyles").Visible = False
        Catch exc As COMException
            ' nothing
        End Try

        ' On a password mismatch the dialog stays open and nothing has been applied yet.
        If IsPasswordOK() = False Then Return

        ApplyProperties()
        Try
            lParameter = New BExParameter
            'Quick Save Workbook Title
            If pApplication.LoadedFromServer Then
                ' The backend call is made only when the description text really changed.
                If pApplication.Description <> tbxWorkbookDescription.Text Then

                    ' The parameter set names the action together with the new title, the workbook
                    ' id and the system id; the same set is later passed to pApplication.Process.
                    lParameter.Add("APPLICATION", 0, "WORKBOOK_DESCRIPTION")
                    lParameter.Add("WORKBOOK_TITLE", 0, tbxWorkbookDescription.Text)
                    lParameter.Add("WORKBOOK_ID", pApplication.Properties.WorkbookId)
                    lParameter.Add("SYSTEM_ID", CommunicationFactory.SAPConnection.BWSystem)

                    ' Sends the parameters to the backend; any messages it returns are collected
                    ' in lMessages.
                    CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParameter.ToString, lExportTab, lDoc, lMessages, BExApplication.StatisticInfo)

                    'show messages in message log popup
                    Dim lTmpMsgs As BExMessages
                    ' If messages come back, the text box is reset to the old description before
                    ' the popup. Example: old "A", typed "B", messages returned: the text becomes
                    ' "A", so the lines below write "A" back and the title stays unchanged.
                    If lMessages.Count > 0 Then
                        lTmpMsgs = New BExMessages(lMessages)
                        Dim lMsgLogPopup As New BExMessagePopup(lTmpMsgs)

                        tbxWorkbookDescription.Text = pApplication.Description

                        lMsgLogPopup.ShowDialog()
                    End If


                    ' Runs whether or not messages came back, using whatever the text box holds at
                    ' this point.
                    pApplication.Description = tbxWorkbookDescription.Text
                    pApplication.Process(lParameter)
                    pApplication.Workbook.Windows(1).Caption = tbxWorkbookDescription.Text
                End If
            End If
        Catch ex As BExApplication.BExConnectionLostException
            ' A lost connection is stored in Tag instead of propagating, and the dialog still
            ' closes below.
            Me.Tag = ex
        End Try

        Me.Close()
    End Sub

    ''' <summary>
    ''' Toggles between removing and attaching macros; when the project is not accessible, neither
    ''' branch runs and nothing happens.
    ''' </summary>
    Private Sub btnRemoveMacros_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemoveMacros.Click
        Select Case pApplication.HasMacrosAttached
            Case BExExcelApplication.BExHasMacrosAttached.True
                pApplication.RemoveVBACode()
                btnRemoveMacros.Text = BExAddInTexts.AttachMacros
                MsgBox(BExAddInTexts.MacrosSuccesfullyRemovedFromWorkbook, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
            Case BExExcelApplication.BExHasMacrosAttached.False
                btnRemoveMacros.Text = BExAddInTexts.DeleteMacros
                pApplication.AttachVBACode()
                MsgBox(BExAddInTexts.MacrosSuccesfullyAttachedToTheWorkbook, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
        End Select
    End Sub

    ''' <summary>
    ''' A tooltip appears only when the VBA project cannot be accessed; otherwise it is cleared.
    ''' </summary>
    Private Sub btnRemoveMacros_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemoveMacros.MouseHover
        If pApplication.HasMacrosAttached = BExExcelApplication.BExHasMacrosAttached.NoAccessToProject Then
            ttpWorkbookProperties.SetToolTip(btnRemoveMacros, BExAddInTexts.NoAccessToVBProjectOfTheWorkbook)
        Else
            ttpWorkbookProperties.SetToolTip(btnRemoveMacros, "")
        End If
    End Sub

    ''' <summary>
    ''' Sets the host cursor and shows a built-in host dialog by index; COM failures are only
    ''' traced.
    ''' </summary>
    Private Sub btnStyleColours_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStyleColours.Click
        Try
            BExConnect.ExcelApplication.cursor = -4143
            BExConnect.ExcelApplication.Dialogs(161).Show()
        Catch ex As COMException
            Trace.WriteLine("Error in Selection of Colours - BExWBProperties->btnStyleColours_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Despite the name, this writes the workbook's current styles into the selected theme; with
    ''' the empty row selected it returns at once.
    ''' </summary>
    Private Sub btnThemeApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnThemeApply.Click
        Dim lTheme As BExTheme

        If CStr(lbxTheme.SelectedValue) = "" Then
            Return
        End If

        Cursor.Current = Cursors.WaitCursor
        lTheme = BexThemes.Theme(CStr(lbxTheme.SelectedValue))

        pApplication.UpdateThemeFromCurrentStyles(lTheme)
        MsgBox(BExAddInTexts.ThemeSuccessfullyUpdatedFromWorkbook, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub btnThemeApply_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnThemeApply.MouseHover
        ttpWorkbookProperties.SetToolTip(btnThemeApply, BExAddInTexts.ReadStylesFromWorkbookAndWriteItToSelectedTheme)
    End Sub

    ''' <summary>
    ''' Removes the theme from the front-end collection and then rebuilds the whole theme tab.
    ''' </summary>
    Private Sub btnThemeDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnThemeDelete.Click
        Dim lName As String

        If lbxTheme.SelectedItem Is Nothing Then
            Return
        End If

        lName = CStr(lbxTheme.SelectedValue)
        BexThemes.Delete(lName)
        MsgBox(BExAddInTexts.ThemeSucessfullyRemovedFromTheFrontendCollection(lName), MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)

        SetPropertiesTabThemes()
    End Sub

    Private Sub btnThemeDelete_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnThemeDelete.MouseHover
        ttpWorkbookProperties.SetToolTip(btnThemeDelete, BExAddInTexts.DeleteTheSelecetedTheme)
    End Sub

    ''' <summary>
    ''' Suggests cPrefix plus a GUID. Cancel or an empty entry returns. The name is upper-cased, and
    ''' names over 30 characters, existing names and names that CheckName rejects are refused.
    ''' Example: "my_theme" becomes "MY_THEME", eight characters, and is accepted if new.
    ''' </summary>
    Private Sub btnThemeNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnThemeNew.Click
        Dim lTN As String
        Dim lDT As DataTable
        Dim lRow As DataRow
        Dim lErrMessage As String
        Dim lNew As BExTheme

        lTN = InputBox(BExAddInTexts.PleaseEnterANewThemeName, BExAddInTexts.BusinessExplorer, cPrefix & BExGUID.GetGuid25, -1, -1)
        If lTN = "" Then Return
        lTN = lTN.ToUpper
        If lTN.Length > 30 Then
            MsgBox(BExAddInTexts.PleaseEnterAThemeNameWithAtMost30Characters, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
        Else
            If BexThemes.Theme(lTN) Is Nothing Then
                lErrMessage = BexThemes.CheckName(lTN)
                If lErrMessage = "" Then
                    lNew = BexThemes.Add(lTN)
                    ' The new row is appended to the table already bound to lbxTheme and selected,
                    ' without reloading from the backend.
                    lDT = CType(lbxTheme.DataSource, DataTable)
                    lRow = lDT.NewRow
                    lRow.Item(cColumnName) = lNew.Name
                    lDT.Rows.Add(lRow)
                    lbxTheme.SelectedValue = lNew.Name
                Else
                    MsgBox(lErrMessage, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
                End If
            Else
                MsgBox(BExAddInTexts.ThemeAlreadyExists, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
            End If
        End If
    End Sub

    Private Sub btnThemeNew_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnThemeNew.MouseHover
        ttpWorkbookProperties.SetToolTip(btnThemeNew, BExAddInTexts.CreateANewThemeOnTheFrontend)
    End Sub


    ''' <summary>
    ''' Saves the whole front-end theme collection, so themes created or deleted here are stored
    ''' only after this.
    ''' </summary>
    Private Sub btnThemeSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnThemeSave.Click

        Cursor.Current = Cursors.WaitCursor
        BexThemes.SaveToBackend()
        MsgBox(BExAddInTexts.ThemesSuccessfullySaved, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub btnThemeSave_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnThemeSave.MouseHover
        ttpWorkbookProperties.SetToolTip(btnThemeSave, BExAddInTexts.SaveTheThemeCollectionToTheBW)
    End Sub

    Private Sub cbxProtectWorkbook_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbxProtectWorkbook.CheckedChanged
        If cbxProtectWorkbook.Checked Then
            gbxPassword.Enabled = True
        Else
            gbxPassword.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the menu on every popup. The cursor position is mapped to a row; on -1 the menu
    ''' stays empty because it was cleared first.
    ''' </summary>
    Private Sub ctmWorkbookSettings_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles ctmWorkbookSettings.Popup
        If Not TypeOf sender Is ContextMenu Then

            Return
        End If

        Dim lListBox As ListBox
        Dim lDataRow As DataRow
        Dim lPosition As Point
        Dim lIndex As Integer
        Dim lMenuItemDeletion As DataProviderMenuItem
        Dim lDataProvider As BExDataProvider

        lListBox = CType(Me.ctmWorkbookSettings.SourceControl, ListBox)
        lPosition = New Point

        ctmWorkbookSettings.MenuItems.Clear()

        lPosition = lListBox.PointToClient(Cursor.Position)
        lIndex = lListBox.IndexFromPoint(lPosition)

        If lIndex = -1 Then Return

        ' Moving the selection to the clicked row makes lbxDataProvider.SelectedValue match the
        ' row the menu acts on.
        lListBox.SelectedIndex = lIndex
        lDataRow = CType(CType(lListBox.Items(lIndex), DataRowView).Row, DataRow)

        lDataProvider = CType(lbxDataProvider.SelectedValue, BExDataProvider)

        lMenuItemDeletion = New DataProviderMenuItem(lDataProvider, DataProviderMenuItem.BExCommand.Properties, BExAddInTexts.Properties)
        ' Not binds tighter than And and AndAlso, so this reads as (Submitted And provider exists)
        ' AndAlso Online, and Online is never read on Nothing.
        If pApplication.VariableContainer.Submitted And Not lDataProvider Is Nothing AndAlso lDataProvider.Online Then
            lMenuItemDeletion.Enabled = True
        Else
            lMenuItemDeletion.Enabled = False
        End If
        ctmWorkbookSettings.MenuItems.Add(lMenuItemDeletion)
        AddHandler lMenuItemDeletion.Click, AddressOf ctmWorkbookSettings_MenuItemClick

        lMenuItemDeletion = New DataProviderMenuItem(lDataProvider, DataProviderMenuItem.BExCommand.Delete, BExAddInTexts.Delete)
        ctmWorkbookSettings.MenuItems.Add(lMenuItemDeletion)
        AddHandler lMenuItemDeletion.Click, AddressOf ctmWorkbookSettings_MenuItemClick

        ' The label includes the provider's query description, read directly from lDataProvider.
        lMenuItemDeletion = New DataProviderMenuItem(lDataProvider, DataProviderMenuItem.BExCommand.LocalQueryProperties, BExAddInTexts.LocalQueryPropertiesOf(lDataProvider.Request.Properties.QueryDescription))
        If pApplication.VariableContainer.Submitted And Not lDataProvider Is Nothing AndAlso lDataProvider.IsAssigned AndAlso lDataProvider.Online Then
            lMenuItemDeletion.Enabled = True
        Else
            lMenuItemDeletion.Enabled = False
        End If
        AddHandler lMenuItemDeletion.Click, AddressOf ctmWorkbookSettings_MenuItemClick
        ctmWorkbookSettings.MenuItems.Add(lMenuItemDeletion)

        lMenuItemDeletion = New DataProviderMenuItem(lDataProvider, DataProviderMenuItem.BExCommand.Copy, BExAddInTexts.Copy)
        If pApplication.VariableContainer.Submitted And Not lDataProvider Is Nothing AndAlso lDataProvider.IsAssigned AndAlso lDataProvider.Online Then
            lMenuItemDeletion.Enabled = True
        Else
            lMenuItemDeletion.Enabled = False
        End If
        ctmWorkbookSettings.MenuItems.Add(lMenuItemDeletion)
        AddHandler lMenuItemDeletion.Click, AddressOf ctmWorkbookSettings_MenuItemClick

    End Sub

    ''' <summary>
    ''' Dispatches on the command stored on the clicked item; any exception is wrapped and rethrown.
    ''' </summary>
    Private Sub ctmWorkbookSettings_MenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.Cursor = Cursors.WaitCursor
            Dim lMenuItemDeletion As DataProviderMenuItem = CType(sender, DataProviderMenuItem)

            Select Case lMenuItemDeletion.pCommand
                Case DataProviderMenuItem.BExCommand.LocalQueryProperties
                    ' The modal properties dialog resets the cursor, so the wait cursor is set
                    ' again after it closes.
                    Dim lDialog As Form = New BExHWindQueryProperties(lMenuItemDeletion.pDataProvider, True)
                    lDialog.ShowDialog()
                    Me.Cursor = Cursors.WaitCursor
                Case DataProviderMenuItem.BExCommand.Properties
                    btnDataProviderProperties_Click(Nothing, Nothing)
                Case DataProviderMenuItem.BExCommand.Delete
                    ProcessDeleteDataProvider()
                Case DataProviderMenuItem.BExCommand.Copy
                    Dim lDataProvider As BExDataProvider = CType(lbxDataProvider.SelectedValue, BExDataProvider)
                    ' Default name pattern: provider "DP_1" with 3 providers gives "Copy of
                    ' DP_1_(3)".
                    Dim lDataProviderName As String = "Copy of " & lDataProvider.Name & "_(" & pApplication.DataProviders.Count & ")"
                    ' With prompting active, the input box repeats until the name is unused; an
                    ' empty answer leaves the Select without copying, and an existing name changes
                    ' the message to ask for a new one.
                    If BExUtil.isActiveANA_DP_COPY_PROMPT = True Then
                        Dim lSuggestedName As String = lDataProviderName
                        Dim lMessageTitle As String = BExAddInTexts.Copy + " - " + lDataProvider.Name + " (" + lDataProvider.Query + ") "
                        Dim lMessageText As String = BExAddInTexts.AssignName
                        Dim lValidEntry As Boolean = False

                        ' Loop until entry is OK
                        Do
                            ' Show
                            lDataProviderName = InputBox(lMessageText, lMessageTitle, lDataProviderName, -1, -1)

                            ' Command was chancelled?
                            If lDataProviderName = "" Then
                                ' Exit from proceedure
                                Exit Select
                            End If

                            ' Does Value already exists?
                            If (pApplication.DataProviders.Item(lDataProviderName) IsNot Nothing) Then
                                lMessageText = BExAddInTexts.PleaseUseANewName
                            Else
                                ' Value OK!
                                Exit Do

                            End If

                            ' Reset flag
                            lValidEntry = False

                        Loop
                    End If

                    ' The name falls back to a generated GUID if it already exists or has 30 or
                    ' more characters; "Copy of DP_1_(3)" has 16 and is kept.
                    If pApplication.DataProviders.Item(lDataProviderName) IsNot Nothing OrElse lDataProviderName.Length >= 30 Then
                        lDataProviderName = BExGUID.GetGuid25
                    End If
                    lDataProvider.CreateCopy(lDataProviderName, False)
                    SetPropertiesTabDataProvider()
            End Select
            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lists provider names in position order plus a trailing empty entry. Setting Text raises
    ''' TextChanged, so pVariantDataProvider becomes "" when its provider no longer exists.
    ''' </summary>
    Private Sub drdnVariantDataprovider_Refresh()
        Dim lDP As BExDataProvider
        Dim lDPList As List(Of BExDataProvider)

        drdnVariantDataprovider.Items.Clear()
        lDPList = pApplication.DataProviders.GetDataProvidersSortedByPosition
        For Each lDP In lDPList
            drdnVariantDataprovider.Items.Add(lDP.Name)
        Next lDP

        drdnVariantDataprovider.Items.Add("")
        If Not pApplication.DataProviders.Item(pVariantDataProvider) Is Nothing Then
            drdnVariantDataprovider.Text = pVariantDataProvider
        Else
            drdnVariantDataprovider.Text = ""
        End If
    End Sub

    Private Sub drdnVariantDataprovider_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles drdnVariantDataprovider.TextChanged
        pVariantDataProvider = drdnVariantDataprovider.Text
    End Sub

    ''' <summary>
    ''' Delete follows the selection directly. Properties is only ever enabled here, under the same
    ''' rules as in SetPropertiesTabDataProvider, and is disabled only when there is no selection;
    ''' while the list is hidden, the provider stays Nothing.
    ''' </summary>
    Private Sub lbxDataProvider_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lbxDataProvider.SelectedIndexChanged

        If Not lbxDataProvider.SelectedItem Is Nothing Then

            btnDataProviderDelete.Enabled = True
            Dim lSelectedDP As BExDataProvider = Nothing
            If lbxDataProvider.Visible Then
                lSelectedDP = CType(lbxDataProvider.SelectedValue, BExDataProvider)
            End If

            If (BExUtil.isActiveANA_DESIGNMODE_OPT) Then

                If Not lSelectedDP Is Nothing Then

                    btnDataProviderProperties.Enabled = True

                End If

            Else
                If pApplication.VariableContainer.Submitted And (Not lSelectedDP Is Nothing AndAlso lSelectedDP.Online) Then
                    btnDataProviderProperties.Enabled = True
                End If
            End If
        Else
            btnDataProviderProperties.Enabled = False
            btnDataProviderDelete.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The drop is accepted only with sorting active and a DragContext payload. The target row
    ''' comes from the drop point converted from screen to client coordinates; the map is rebuilt
    ''' after the move.
    ''' </summary>
    Private Sub lbxDataProvider_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles lbxDataProvider.DragDrop

        If Not BExUtil.isActiveANA_ALLOW_DP_SORT Then
            Return
        End If

        If TypeOf sender Is ListBox Then

            Dim lSender As ListBox = CType(sender, ListBox)
            If lSender Is Nothing Then
                Return
            End If

            'check if the Data type we support is being dragged
            If Not e.Data.GetDataPresent(GetType(DragContext)) Then
                Return
            End If

            Dim lContext As DragContext = CType(e.Data.GetData(GetType(DragContext)), DragContext)
            If lContext Is Nothing Then
                Return
            End If

            'the sourceIndex is stored here.
            Dim lSourceIndex As Integer = lContext.Index

            ' The target Index is computed with the mouse position
            Dim lTargetIndex As Integer = lSender.IndexFromPoint(lSender.PointToClient(New Point(e.X, e.Y)))

            ' exchange and Fill List with Data
            HelperListBox.MoveItemSourceToTarget(lContext.ListBox, lSender, lSourceIndex, lTargetIndex)
            SetDataProvidersPosition()

            ' Select the currently moved item
            If lContext.ListBox.Name = lSender.Name Then
                lSender.SelectedIndex = lTargetIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the Move effect so drops are allowed while sorting is active; without it, no drop would
    ''' be accepted.
    ''' </summary>
    Private Sub lbxDataProvider_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lbxDataProvider.DragOver

        If Not BExUtil.isActiveANA_ALLOW_DP_SORT Then
            Return
        End If

        e.Effect = DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' Only single clicks count: left arms a drag, right selects and focuses the row under the
    ''' cursor so the context menu acts on it.
    ''' </summary>
    Private Sub lbxDataProvider_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbxDataProvider.MouseDown

        If Not BExUtil.isActiveANA_ALLOW_DP_SORT Then
            Return
        End If
        ' fire the start of the DnD only if the Mouseclick is invoked once
        ' we want no error (user had clicked more than once on the listbox1)

        ' start d&d only on left mouse click
        If (e.Clicks = 1) Then
            If (e.Button = MouseButtons.Left) Then
                pDragStart = True
            ElseIf (e.Button = MouseButtons.Right) Then
                If TypeOf sender Is ListBox Then
                    ' get the Selected item
                    Dim lListBox As ListBox = CType(sender, ListBox)
                    Dim lPosition As Point
                    lPosition = lListBox.PointToClient(Cursor.Position)
                    Dim lIndex As Integer = lListBox.IndexFromPoint(lPosition)
                    lListBox.SelectedIndex = lIndex
                    lListBox.Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The drag flag is consumed on the first move after the press, and the drag starts only while
    ''' the left button is still held.
    ''' </summary>
    Private Sub lbxDataProvider_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbxDataProvider.MouseMove

        If Not BExUtil.isActiveANA_ALLOW_DP_SORT Then
            Return
        End If
        If Not (pDragStart) Then Return
        pDragStart = False

        If (Not ((e.Button And MouseButtons.Left) = MouseButtons.Left)) Then Return
        If (TypeOf (sender) Is ListBox) = False Then Return

        Dim lContext As New DragContext

        'cast the sender object into ListBox type
        lContext.ListBox = CType(sender, ListBox)

        If (lContext.ListBox.SelectedItem Is Nothing) Then Exit Sub
        ' MouseEventArgs coordinates are already relative to the list box, so they go straight to
        ' IndexFromPoint.
        lContext.Index = lContext.ListBox.IndexFromPoint(e.X, e.Y)
        lContext.DataProvider = CType(CType(lContext.ListBox.SelectedItem, DataRowView).Row, DataRow)
        lContext.ListBox.PointToClient(New Point(e.X, e.Y))

        If (lContext.Index = -1) Then
            Exit Sub
        End If

        ' DoDragDrop blocks until the drop ends; lbxDataProvider_DragDrop performs the actual
        ' move.
        Dim lResult As DragDropEffects = lContext.ListBox.DoDragDrop(lContext, DragDropEffects.Move)
    End Sub

    ''' <summary>
    ''' Sets the drag start to false if the user left the listbox with the cursor
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub lbxDataProvider_DragDropCancel()
        pDragStart = False
    End Sub


    ''' <summary>
    ''' Both item buttons follow the selection, so they act only on a selected item name.
    ''' </summary>
    Private Sub lbxItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lbxItems.SelectedIndexChanged
        If Not lbxItems.SelectedItem Is Nothing Then
            btnItemProperties.Enabled = True
            btnItemDelete.Enabled = True
        Else
            btnItemProperties.Enabled = False
            btnItemDelete.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Works only for host version 11 or later. If the "BExStyles" sheet is missing, it is copied
    ''' from the add-in workbook before the first sheet, and styles brought along with the
    ''' "_BExAnalyzer" suffix are deleted.
    ''' </summary>
    Private Sub lbxStyles_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lbxStyles.DoubleClick
        If BExConnect.ExcelApplication.Version >= 11 Then
            Try
                pApplication.Workbook.Sheets("BExStyles").Activate()
            Catch ex As COMException
                BExConnect.ExcelApplication.Workbooks("BExAnalyzer.xla").Sheets("BExStyles").Copy(Before:=pApplication.Workbook.Sheets(1))
                pApplication.Workbook.Sheets("BExStyles").Activate()
                Dim lWbStyle As Object

                For Each lWbStyle In pApplication.Workbook.Styles
                    Dim lName As String = lWbStyle.NAme
                    ' Both name tests are evaluated, and only styles matching prefix and suffix
                    ' are removed.
                    If lName.StartsWith("SAPBEX") And lName.EndsWith("_BExAnalyzer") Then
                        lWbStyle.Delete()
                    End If
                Next
            End Try

            Dim lSapbex As ArrayList = New ArrayList
            Dim lKey As String

            For Each lKey In psStyleRange.Keys
                lSapbex.Add(lKey)
            Next

            Dim lWorkSheet As Object
            Dim lStyle As String

            lWorkSheet = pApplication.Workbook.Sheets("BExStyles")

            For Each lStyle In lSapbex
                ' Every mapped style is applied to its ranges so the sample sheet shows all of
                ' them; Range accepts multi-area strings such as "E9,E12".
                lWorkSheet.Range(psStyleRange.Item(lStyle)).Style = lStyle
            Next

            ' Selects the ranges of the style picked in the list before a built-in host dialog is
            ' shown by index; OK or Cancel hides the sheet again.
            lWorkSheet.Range(psStyleRange.Item(lbxStyles.SelectedValue)).Select()
            BExConnect.ExcelApplication.Dialogs(229).Show()
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' With the empty row, apply and delete are off; otherwise they follow the theme authorization.
    ''' </summary>
    Private Sub lbxTheme_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lbxTheme.SelectedIndexChanged
        Dim lSelected As String

        lSelected = ""
        If Not lbxTheme.SelectedValue Is Nothing Then
            lSelected = lbxTheme.SelectedValue.ToString
        End If
        If lSelected = "" Then
            btnThemeApply.Enabled = False
            btnThemeDelete.Enabled = False
        Else
            btnThemeApply.Enabled = BexThemes.Authorized
            btnThemeDelete.Enabled = BexThemes.Authorized
        End If
    End Sub

    ''' <summary>
    ''' Writes the macro setting straight into the properties on every change, not only on OK; the
    ''' Nothing check covers events raised before the constructor assigns pApplication.
    ''' </summary>
    Private Sub rbRefreshExit_CheckedChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles rbRefreshExit.CheckedChanged
        tbxRefreshMacro.Enabled = rbRefreshExit.Checked
        If Not pApplication Is Nothing Then
            If rbRefreshExit.Checked = True Then
                pApplication.Properties.ExitMacroOnRefresh = tbxRefreshMacro.Text
                pApplication.Properties.ExitMacroOnRefreshDeactivated = ""
            Else
                pApplication.Properties.ExitMacroOnRefresh = ""
                pApplication.Properties.ExitMacroOnRefreshDeactivated = tbxRefreshMacro.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Routes the other radio button's change to the same logic, which reads only the state of
    ''' rbRefreshExit.
    ''' </summary>
    Private Sub rbNoExit_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbNoExit.CheckedChanged
        rbRefreshExit_CheckedChanged(sender, e)
    End Sub


    ''' <summary>
    ''' The drop-down is enabled only in data provider mode; the same handler serves all three radio
    ''' buttons.
    ''' </summary>
    Private Sub rbVariant_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbVariantAuto.CheckedChanged, rbVariantWorkbookID.CheckedChanged, rbVariantDataprovider.CheckedChanged
        If rbVariantAuto.Checked Then
            drdnVariantDataprovider.Enabled = False
        ElseIf rbVariantWorkbookID.Checked Then
            drdnVariantDataprovider.Enabled = False
        Else
            drdnVariantDataprovider.Enabled = True
        End If
    End Sub

    Private Sub rbVariantAuto_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles rbVariantAuto.MouseHover
        ttpWorkbookProperties.SetToolTip(rbVariantAuto, BExAddInTexts.VariantTtpAutomatic)
    End Sub

    Private Sub rbVariantDataprovider_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles rbVariantDataprovider.MouseHover
        ttpWorkbookProperties.SetToolTip(rbVariantDataprovider, BExAddInTexts.VariantTtpDataprovider)
    End Sub

    Private Sub rbVariantWorkbookID_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles rbVariantWorkbookID.MouseHover
        ttpWorkbookProperties.SetToolTip(rbVariantWorkbookID, BExAddInTexts.VariantTtpWorkbook)
    End Sub

    ''' <summary>
    ''' Tab 1 selects the first provider if none is selected; tab 2 refreshes the drop-down so
    ''' providers created or deleted on tab 1 appear there.
    ''' </summary>
    Private Sub tabCtrlProperties_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tabCtrlProperties.SelectedIndexChanged
        'Tab DataProviders
        If tabCtrlProperties.SelectedIndex = 1 Then
            If lbxDataProvider.SelectedIndex = -1 And (lbxDataProvider.Items.Count > 0) Then
                lbxDataProvider.SelectedIndex = 0
            End If
        ElseIf tabCtrlProperties.SelectedIndex = 2 Then
            drdnVariantDataprovider_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Refresh-on-open and single data provider refresh exclude each other: checking this one
    ''' disables and unchecks the other, and unchecking it enables the other again.
    ''' </summary>
    Private Sub cbxRefreshWorkbookOnOpen_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxRefreshWorkbookOnOpen.CheckedChanged
        If cbxRefreshWorkbookOnOpen.Checked Then
            cbxSupportSingleDPRefresh.Enabled = False
            cbxSupportSingleDPRefresh.Checked = False
        Else
            cbxSupportSingleDPRefresh.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Mirror of the handler above, so whichever box is checked last turns the other off.
    ''' </summary>
    Private Sub cbxSupportSingleDPRefresh_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxSupportSingleDPRefresh.CheckedChanged
        If cbxSupportSingleDPRefresh.Checked Then
            cbxRefreshWorkbookOnOpen.Enabled = False
            cbxRefreshWorkbookOnOpen.Checked = False
        Else
            cbxRefreshWorkbookOnOpen.Enabled = True
        End If

    End Sub

#End Region


End Class
