Option Explicit On 
Option Strict Off
Imports dramevel.bi.et.analyzer.api

''' <summary>
''' Form to change item properties of exception lists
''' </summary>
<CLSCompliant(False)> _
Partial Public Class BExItemExceptionListProperties

    Inherits System.Windows.Forms.Form

#Region " Member variables "

    Private WithEvents pContextMenuDisplay As BExContextMenuDisplay

#End Region

#Region " Construction "

    ''' <summary>
    ''' a new default exception list property form
    ''' </summary>
    Private Sub New()

        InitializeComponent()
        ' Init must run after InitializeComponent because it removes the tab and sets texts on
        ' controls created there.
        Init()

    End Sub

    ''' <summary>
    ''' a new non default exception list property form
    ''' </summary>
    ''' <param name="iItem">item for which the property form will be displayed</param>
    Friend Sub New(ByVal iItem As BExExcelItem)

        ' Chaining to the default constructor builds and initialises the controls before
        ' SetProperties fills them.
        Me.New()

        pItem = iItem
        SetProperties(iItem)

    End Sub

#End Region

#Region " Private methods "

    ''' <summary>
    ''' getting properties from form
    ''' </summary>
    ''' <param name="iParameter">parameter to receive properties</param>
    Private Sub GetProperties(ByVal iParameter As BExParameter)

        ' pRangeDisplay must write RANGE here, because IsAddressOccupied reads it back from
        ' the same parameter.
        pDataProviderDisplay.GetProperties(iParameter)

        pRangeDisplay.GetProperties(iParameter)

        iParameter.Add("ITEM_NAME", 0, tbxItemName.Text)
        ' AUTOFIT is "X" when checked and empty otherwise, the pair SetProperties reads back.
        iParameter.Add("AUTOFIT", IIf(cbxAutoFit.Checked, "X", ""))

    End Sub

    ''' <summary>
    ''' sets the form properties according to the specified item
    ''' </summary>
    ''' <param name="iItem">item, which properties are used to set the form</param>
    Private Sub SetProperties(ByVal iItem As BExExcelItem)

        pItem = iItem

        ' The form is filled from the item's serialized state, using the same keys
        ' GetProperties writes.
        Dim lParameter = BExExcelItem.CopyTo(iItem.Serialize)

        pDataProviderDisplay.SetProperties(iItem.Application, lParameter.item("DATA_PROVIDER", 0))

        pRangeDisplay.SetProperties(iItem, lParameter)

        tbxItemName.Text = lParameter.item("ITEM_NAME", 0)
        ' Only an empty AUTOFIT value means off; any other value checks the box.
        If lParameter.item("AUTOFIT", 0) = String.Empty Then
            cbxAutoFit.Checked = False
        Else
            cbxAutoFit.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' sets the handles of the window and the initial state of the dialog
    ''' </summary>
    Private Sub Init()

        ' The context menu tab is never shown; its page still exists, so InitTexts can set its
        ' text.
        tabCtrlProperties.TabPages.Remove(tabContextMenu)

        InitAccessibility()

        InitHelpInfo()

        InitIcons()

        InitTexts()

    End Sub

    ''' <summary>
    ''' initialises the accessibility properties
    ''' </summary>
    Private Sub InitAccessibility()

    End Sub

    ''' <summary>
    ''' attaches the window to the help ID
    ''' </summary>
    Private Sub InitHelpInfo()

        ' Help is wired only while connected; otherwise the help button has no target.
        If Communication.CommunicationFactory.Connected() Then
            hlpException.HelpNamespace = Communication.BExURLServices.GetDocuUrl(Communication.BExURLServices.BExTopic.TOP_MESSAGE, "", Nothing)
            hlpException.SetHelpNavigator(Me, HelpNavigator.Index)
        End If

    End Sub

    ''' <summary>
    ''' sets the icons for each component on the form
    ''' </summary>
    Private Sub InitIcons()

        Dim manager As New System.Resources.ResourceManager(GetType(BExItemExceptionListProperties))
        Icon = CType(manager.GetObject("$this.Icon"), System.Drawing.Icon)

    End Sub

    ''' <summary>
    ''' sets the texts of the property form
    ''' </summary>
    Private Sub InitTexts()

        Me.Text = BExAddInTexts.ExceptionListProperties
        lblItemName.Text = BExAddInTexts.ExceptionListName

        btnCancel.Text = BExAddInTexts.Cancel
        btnOkay.Text = BExAddInTexts.Ok

        Me.tabGeneral.Text = BExAddInTexts.General
        Me.tabContextMenu.Text = BExAddInTexts.ContextMenu

        gbxProperties.Text = BExAddInTexts.Properties

        cbxAutoFit.Text = BExAddInTexts.AutoFit

    End Sub

    ''' <summary>
    ''' checks if the cell at the potentially new address of the item is already occupied by another item
    ''' </summary>
    ''' <param name="iParameter">potential new address for the item</param>
    ''' <returns>potential new address is already occupied</returns>
    Private Function IsAddressOccupied(ByVal iParameter As BExParameter) As Boolean

        Dim lRange As Object
        ' The address is resolved on the item's own workbook and worksheet.
        lRange = BExRange.GetRange(pItem.WorkbookName, pItem.WorksheetName, iParameter.item("RANGE", 0))

        ' The item is passed along with the range, and the Boolean result is taken as the
        ' occupied flag.
        Return pItem.Application.item(lRange, pItem)

    End Function

    ''' <summary>
    ''' event handler for OK button
    ''' </summary>
    ''' <param name="iSender">sender of event</param>
    ''' <param name="iEventArgs">additional event arguments</param>
    Private Sub btnOkay_Click(ByVal iSender As Object, ByVal iEventArgs As System.EventArgs) Handles btnOkay.Click

        ' The command name goes in first, then the form values, and the whole set is sent to
        ' Process in one call.
        Dim lParameter As New BExParameter
        lParameter.Add("CMD", 0, "SET_PROPERTIES")
        GetProperties(lParameter)

        If IsAddressOccupied(lParameter) Then
            ' When the cell is occupied, nothing is processed and the dialog stays open with
            ' its entries kept.
            MsgBox(BExAddInTexts.TheCellIsAlreadyOccupiedByAnItemChooseADifferentCell, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
            Exit Sub
        End If

        pItem.Application.Process(lParameter)

        ' The form is hidden, not closed, so it is not disposed here.
        Me.Hide()

    End Sub

    ''' <summary>
    ''' invokes the workbook property form
    ''' </summary>
    ''' <param name="sender">sender of event</param>
    ''' <param name="e">additional event parameters</param>
    Private Sub cmdInvokeWBProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Dim lWBPropertiesForm = New BExWBProperties(pItem.Application)
            lWBPropertiesForm.Show()

        Catch lEx As Exception
            ' Any failure opening the workbook properties is rethrown with the original as
            ' inner exception.
            Throw New Exception("CriticalProgramError", lEx)

        End Try

    End Sub

    ''' <summary>
    ''' handles the event that a range for the related property is entered
    ''' </summary>
    ''' <param name="iCorrect">entered range is correct</param>
    Private Sub pRangeDisplay_RangeEntered(ByVal iCorrect As Boolean) Handles pRangeDisplay.RangeEntered

        ' OK stays disabled while the entered range is invalid.
        btnOkay.Enabled = iCorrect

    End Sub

    ''' <summary>
    ''' displays the variable name in a tooltip
    ''' </summary>
    Private Sub tbxItemName_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The read-only box is 200 pixels wide, so the tooltip shows names longer than that in
        ' full.
        ttpExceptionListProperty.SetToolTip(tbxItemName, tbxItemName.Text)

    End Sub

#End Region

#Region " Member variables "

    Private pItem As BExExcelItem

#End Region

End Class
