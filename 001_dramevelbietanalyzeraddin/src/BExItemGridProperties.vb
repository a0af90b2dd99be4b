' Provides the properties dialog for an analysis grid item. Construction builds the form, drops
' three tabs and selects the last remembered tab, then loads the item's serialized parameters into
' the nested display controls and the check boxes. On OK, the values are collected into a new
' parameter set tagged CMD SET_PROPERTIES, the target range is checked for another item, and the
' set is passed to the item's application for processing. Boolean settings travel as "X" for on
' and an empty string for off, and the chosen tab name is shared across all dialog instances.
Imports System.Resources
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.Communication.RSR_XLS_RFC
Imports dramevel.bi.et.Communication.BExURLServices
Imports System.Collections.Generic

Public Class BExItemGridProperties

    ' ******************************************************************************
    ' MEMBER VARIABLES
    ' properties
    Private pItem As BExItemGrid
    ' static variables to satisfy user's last input
    Private Shared psDefaultTabName As String

    ' ******************************************************************************
    ' METHODS
    Private Sub New()
        InitializeComponent()
        ' Init runs before the item is known, so it may only touch form state and never pItem.
        Init()
    End Sub
    Friend Sub New(iItem As BExExcelItem)
        Me.New()
        pItem = iItem
        ' Fails before any control is filled, so SetProperties can rely on pItem being set.
        If pItem Is Nothing Then Throw New Exception("Missing Item")
        SetProperties(iItem)
    End Sub

    Private Sub GetProperties(iParameter As BExParameter)
        ' Each nested display appends its own entries to the shared parameter set before the flags
        ' below are added.
        pDataProviderDisplay.GetProperties(iParameter)
        pRangeDisplay.GetProperties(iParameter)
        pTargetDataProviderDisplay.GetProperties(iParameter)
        pClippingDisplay.GetProperties(iParameter)
        pAssociatedChartsDisplay.GetProperties(iParameter)
        pContextMenuDisplay.GetProperties(iParameter)
        pCustomContextMenuDisplay.GetProperties(iParameter)

        iParameter.Add("ITEM_NAME", 0, tbxItemName.Text)
        If cbxFormula.Checked Then
            iParameter.Add("FORMULA", 0, "X")
        Else
            iParameter.Add("FORMULA", 0, "")
        End If
        If cbxReferenceKeys.Checked Then
            iParameter.Add("REFERENCE_KEYS", 0, "X")
        Else
            iParameter.Add("REFERENCE_KEYS", 0, "")
        End If
        If cbxAdjustPrintArea.Checked Then
            iParameter.Add("ADJUST_PRINT_AREA", 0, "X")
        Else
            iParameter.Add("ADJUST_PRINT_AREA", 0, "")
        End If
        If cbxCellProtection.Checked Then
            iParameter.Add("PROTECTION", 0, "X")
        Else
            iParameter.Add("PROTECTION", 0, "")
        End If
        If cbxDisplaySortIcons.Checked Then
            iParameter.Add("SORT_ICONS", 0, "X")
        Else
            iParameter.Add("SORT_ICONS", 0, "")
        End If
        If cbxSuppressNewLines.Checked Then
            iParameter.Add("SUPPRESS_NEW_LINES", 0, "X")
        Else
            iParameter.Add("SUPPRESS_NEW_LINES", 0, "")
        End If
        If cbxDrillDownWhenConvertToFormula.Checked Then
            iParameter.Add("DRILL_DOWN_ON_CONV", 0, "X")
        Else
            iParameter.Add("DRILL_DOWN_ON_CONV", 0, "")
        End If
        If cbxFormat.Checked Then
            iParameter.Add("FORMAT", 0, "X")
        Else
            iParameter.Add("FORMAT", 0, "")
        End If
        If cbxNavigation.Checked Then
            iParameter.Add("NAVIGATION", 0, "X")
        Else
            iParameter.Add("NAVIGATION", 0, "")
        End If
        If cbxAutoFit.Checked Then
            iParameter.Add("AUTOFIT", 0, "X")
        Else
            iParameter.Add("AUTOFIT", 0, "")
        End If
        ' The radio group maps to two keys: Icon sets only HIERARCHY_ICONS, Text sets only
        ' HIERARCHY_TEXT_PREFIXES, and None clears both.
        If rdIcon.Checked Then
            iParameter.Add("HIERARCHY_ICONS", 0, "X")
            iParameter.Add("HIERARCHY_TEXT_PREFIXES", 0, "")
        ElseIf rdText.Checked Then
            iParameter.Add("HIERARCHY_TEXT_PREFIXES", 0, "X")
            iParameter.Add("HIERARCHY_ICONS", 0, "")
        Else
            iParameter.Add("HIERARCHY_TEXT_PREFIXES", 0, "")
            iParameter.Add("HIERARCHY_ICONS", 0, "")
        End If
        If cbxDoNotDeleteNumberFormat.Checked Then
            iParameter.Add("DO_NOT_DELETE_NUMBER_FORMATS", 0, "X")
        Else
            iParameter.Add("DO_NOT_DELETE_NUMBER_FORMATS", 0, "")
        End If
        If cbxShowCommentsAsExcelComments.Checked Then
            iParameter.Add("SHOW_COMMENTS_AS_EXCEL_COMMENTS", 0, "X")
        Else
            iParameter.Add("SHOW_COMMENTS_AS_EXCEL_COMMENTS", 0, "")
        End If
        If cbxHighlightStructureMembers.Checked Then
            iParameter.Add("HIGHLIGHT_STRUCTURE_MEMBERS", 0, "X")
        Else
            iParameter.Add("HIGHLIGHT_STRUCTURE_MEMBERS", 0, "")
        End If
    End Sub

    Private Sub SetProperties(iItem As BExExcelItem)
        ' Works on a copy rebuilt from the item's serialized state, not on the item itself.
        Dim lParameter As BExParameter = BExExcelItem.CopyTo(iItem.Serialize)
        pDataProviderDisplay.SetProperties(pItem.Application, lParameter.Item("DATA_PROVIDER", 0))
        pRangeDisplay.SetProperties(pItem, lParameter)
        pTargetDataProviderDisplay.SetProperties(pItem)
        pClippingDisplay.SetProperties(pItem, lParameter)
        pAssociatedChartsDisplay.SetProperties(pItem, lParameter)
        pContextMenuDisplay.SetProperties(pItem, lParameter)
        pCustomContextMenuDisplay.SetProperties(pItem, lParameter)
        tbxItemName.Text = lParameter.Item("ITEM_NAME", 0)
        ' Any non-empty value checks the box, e.g. "X" gives True and "" gives False. A change
        ' from the default raises CheckedChanged, which runs CheckReferenceKeys.
        cbxFormula.Checked = IIf(lParameter.Item("FORMULA", 0) = "", False, True)
        ' Setting Checked in code does not raise Click, so the scrolling lock that
        ' cbxFormula_Click applies is repeated here for a grid loaded in formula mode.
        If cbxFormula.Checked Then
            pClippingDisplay.DisableScrolling(True)
        End If
        cbxReferenceKeys.Checked = IIf(lParameter.Item("REFERENCE_KEYS", 0) = "", False, True)
        cbxAdjustPrintArea.Checked = IIf(lParameter.Item("ADJUST_PRINT_AREA", 0) = "", False, True)
        cbxCellProtection.Checked = IIf(lParameter.Item("PROTECTION", 0) = "", False, True)
        cbxDisplaySortIcons.Checked = IIf(lParameter.Item("SORT_ICONS", 0) = "", False, True)
        ' Unlike most neighbouring flags, these two are checked only for the exact value "X", not
        ' for any non-empty value.
        cbxDrillDownWhenConvertToFormula.Checked = IIf(lParameter.Item("DRILL_DOWN_ON_CONV", 0) = "X", True, False)
        cbxShowCommentsAsExcelComments.Checked = IIf(lParameter.Item("SHOW_COMMENTS_AS_EXCEL_COMMENTS", 0) = "X", True, False)
        cbxFormat.Checked = IIf(lParameter.Item("FORMAT", 0) = "", False, True)
        cbxNavigation.Checked = IIf(lParameter.Item("NAVIGATION", 0) = "", False, True)
        cbxAutoFit.Checked = IIf(lParameter.Item("AUTOFIT", 0) = "", False, True)
        rdText.Checked = IIf(lParameter.Item("HIERARCHY_TEXT_PREFIXES", 0) = "", False, True)
        rdIcon.Checked = IIf(lParameter.Item("HIERARCHY_ICONS", 0) = "", False, True)
        ' None is checked only when neither hierarchy key has a value.
        rdNone.Checked = Not rdIcon.Checked And Not rdText.Checked
        cbxHighlightStructureMembers.Checked = IIf(lParameter.Item("HIGHLIGHT_STRUCTURE_MEMBERS", 0) = "", False, True)

        ' These two values come from typed properties of the grid rather than from the parameter
        ' set. If the conversion or the read throws, both boxes keep their designer defaults and
        ' loading carries on.
        Try
            Dim lItemGrid As BExItemGrid
            lItemGrid = iItem
            cbxSuppressNewLines.Checked = lItemGrid.SuppressNewLines
            cbxDoNotDeleteNumberFormat.Checked = lItemGrid.DoNotDeleteNumberFormat
        Catch ex As Exception
        End Try
        ' Runs last, so the tooltip shows the item name that was just loaded.
        SetTooltips()
    End Sub

    ' Methods issued after creating components
    Private Sub Init()
        ' The tabs are removed before SetSelectedTabstrip runs, so a remembered name that matches
        ' one of them finds no page.
        tabCtrlProperties.TabPages.Remove(tabContextMenu)
        tabCtrlProperties.TabPages.Remove(tabCustomContextMenu)
        tabCtrlProperties.TabPages.Remove(tabTargetDP)
        ' Removed pages are also hidden, so they stay invisible if anything adds them back.
        tabContextMenu.Hide()
        tabCustomContextMenu.Hide()
        InitAccessibility()
        InitHelpInfo()
        InitIcons()
        InitProperties()
        InitTexts()
        SetSelectedTabstrip()
    End Sub
    Private Sub InitAccessibility()
    End Sub

    Private Sub InitHelpInfo()
        ' The help namespace needs a documentation URL from the server, so help is set up only
        ' while a connection exists.
        If Communication.CommunicationFactory.Connected Then
            hlpGrid.HelpNamespace = GetDocuUrl(BExTopic.Tasks, "", Nothing)
            hlpGrid.SetHelpNavigator(Me, HelpNavigator.Index)
        End If
    End Sub

    Private Sub InitIcons()
        Dim lResources As ResourceManager = New ResourceManager(GetType(BExItemNavBlockProperties))
        Icon = CType(lResources.GetObject("$this.Icon"), Icon)
    End Sub
    Private Sub InitProperties()
        ' The box is hidden, but GetProperties and SetProperties still read and write its
        ' DRILL_DOWN_ON_CONV value.
        cbxDrillDownWhenConvertToFormula.Visible = False
        ' The comments option is shown only when that feature is active.
        If BExUtil.isActiveANA_SHOW_COMMENTS Then
            cbxShowCommentsAsExcelComments.Visible = True
        Else
            cbxShowCommentsAsExcelComments.Visible = False
        End If
    End Sub
    Private Sub InitTexts()
        Me.Text = BExAddInTexts.AnalysisGridProperties
        lblItemName.Text = BExAddInTexts.AnalysisGridName
        btnCancel.Text = BExAddInTexts.Cancel
        btnOkay.Text = BExAddInTexts.Ok
        tabGeneral.Text = BExAddInTexts.General
        tabCharts.Text = BExAddInTexts.AssociatedCharts
        tabTargetDP.Text = BExAddInTexts.TargetDataProvider
        tabClipping.Text = BExAddInTexts.Clipping
        tabContextMenu.Text = BExAddInTexts.ContextMenu
        gbxBehaviour.Text = BExAddInTexts.Behaviour
        cbxFormula.Text = BExAddInTexts.Formula
        cbxReferenceKeys.Text = BExAddInTexts.ReferenceKeys
        cbxAdjustPrintArea.Text = BExAddInTexts.AdjustPrintarea
        cbxCellProtection.Text = BExAddInTexts.EnableCellProtection
        cbxDisplaySortIcons.Text = BExAddInTexts.DisplaySortIcons
        cbxSuppressNewLines.Text = BExAddInTexts.SuppressNewLines
        cbxDrillDownWhenConvertToFormula.Text = BExAddInTexts.DrillDownOnConvertToFormula
        cbxFormat.Text = BExAddInTexts.ApplyFormatting
        cbxNavigation.Text = BExAddInTexts.AllowNavigation
        cbxAutoFit.Text = BExAddInTexts.AutoFit
        gbxHierarchyDisplay.Text = BExAddInTexts.DisplayHierarchyIcons
        rdNone.Text = BExAddInTexts.None
        rdIcon.Text = BExAddInTexts.DisplayIcons
        cbxDoNotDeleteNumberFormat.Text = BExAddInTexts.DoNotDeleteNumberFormatsWhenConvertingToFormula
        cbxShowCommentsAsExcelComments.Text = BExAddInTexts.ShowCommentsAsExcelComments
        cbxHighlightStructureMembers.Text = BExAddInTexts.HighlightStructureMembers
    End Sub
    Private Function IsAddressOccupied(iParameter As BExParameter) As Boolean
        ' Resolves the RANGE entry that GetProperties collected into an address on the item's own
        ' workbook and worksheet, then asks the application whether that address is taken, passing
        ' this item along with it.
        Dim lAddress As Object = BExRange.GetRange(pItem.WorkbookName, pItem.WorksheetName, iParameter.Item("RANGE", 0))
        Return pItem.Application.Item(lAddress, pItem)
    End Function
    Private Sub SetSelectedTabstrip()
        ' On first use the shared name is Nothing, which VB treats as equal to "", so the first
        ' tab is chosen. If a saved name matches no page, the control keeps its current selection.
        If psDefaultTabName <> "" Then
            For Each lTabPage As System.Windows.Forms.TabPage In tabCtrlProperties.TabPages
                If psDefaultTabName = lTabPage.Name Then
                    tabCtrlProperties.SelectedTab = lTabPage
                End If
            Next
        Else
            tabCtrlProperties.SelectedTab = tabCtrlProperties.TabPages(0)
        End If
    End Sub
    Private Sub SetTooltips()
        ' Calls the hover handler directly so the tooltip is set before the user first points at
        ' the box.
        tbxItemName_MouseHover(Me, Nothing)
    End Sub
    Private Sub CheckReferenceKeys()
        ' Reference keys can only be used with formulas. Turning formulas off both disables and
        ' clears the box, so GetProperties then writes "" for REFERENCE_KEYS.
        If cbxFormula.Checked Then
            cbxReferenceKeys.Enabled = True
        Else
            cbxReferenceKeys.Enabled = False
            cbxReferenceKeys.Checked = False
        End If
    End Sub
    Private Sub btnOkay_Click(iSender As Object, iEventArgs As EventArgs) Handles btnOkay.Click
        ' Save last entered selection
        psDefaultTabName = tabCtrlProperties.SelectedTab.Name
        Dim l_SetProperties As New BExParameter
        l_SetProperties.Add("CMD", 0, "SET_PROPERTIES")
        GetProperties(l_SetProperties)
        ' If the cell is occupied, only a message is shown: nothing is sent, and the dialog stays
        ' open for another range.
        If IsAddressOccupied(l_SetProperties) Then
            MsgBox(BExAddInTexts.TheCellIsAlreadyOccupiedByAnItemChooseADifferentCell, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
        Else
            Try
                ' A lost connection is stored in Tag and not raised, and any other exception is
                ' wrapped and raised again. In each case the Finally block still sets OK and hides
                ' the form.
                pItem.Application.Process(l_SetProperties)
            Catch lEx As BExApplication.BExConnectionLostException
                Me.Tag = lEx
            Catch ex As Exception
                Throw New Exception("CriticalProgramError", ex)
            Finally
                DialogResult = DialogResult.OK
                Hide()
            End Try
        End If
    End Sub

    Private Sub cbxFormula_CheckedChanged(sender As Object, e As EventArgs) Handles cbxFormula.CheckedChanged
        CheckReferenceKeys()
    End Sub

    Private Sub cbxFormula_Click(sender As Object, e As EventArgs) Handles cbxFormula.Click
        ' Formula mode locks scrolling in the clipping settings, and leaving it unlocks them
        ' again.
        If cbxFormula.Checked Then
            pClippingDisplay.DisableScrolling(True)
        Else
            pClippingDisplay.DisableScrolling(False)
        End If
    End Sub

    Private Sub cmdInvokeWBProperties_Click(sender As Object, e As EventArgs)
        Try
            Dim lWBProperties = New BExWBProperties(pItem.Application)
            lWBProperties.Show()
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    Private Sub pRangeDisplay_RangeEntered(iCorrect As Boolean) Handles pRangeDisplay.RangeEntered
        ' The range display reports whether the entered range is valid, and OK can be pressed only
        ' while it is.
        btnOkay.Enabled = iCorrect
    End Sub
    Private Sub tbxItemName_MouseHover(sender As Object, e As EventArgs) Handles tbxItemName.MouseHover
        ' The tooltip repeats the full name, so a name longer than the text box can still be read.
        Me.ttpGridProperty.SetToolTip(tbxItemName, tbxItemName.Text)
    End Sub

End Class
