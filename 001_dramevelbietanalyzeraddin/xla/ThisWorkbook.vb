''' <summary>
''' The macro workbook's own module: on open it starts the add-in (the COM class BExConnect)
''' and hands it Excel; it passes Excel's application events on to the add-in and unloads the
''' add-in when the workbook closes.
''' </summary>
Public Module ThisWorkbook

    ''' <summary>Excel, handed in when the workbook is opened.</summary>
    Public Application As Excel.Application

    ''' <summary>Excel again, for its application events once the add-in runs.</summary>
    Private WithEvents App As Excel.Application

    ''' <summary>The add-in's BExConnect.</summary>
    Public BEx As Object

    Private ReadOnly cToolbars As String()() = {
        New String() {"xxxBEx Design Toolboxxxx", "BExDesignMode", "BExItemGrid", "BExItemNavBlock", "BExItemFilter", "BExItemButton", "BExItemDropDown",
            "BExItemCheckBox", "BExItemRadio", "BExItemConditionList", "BExItemExceptionList", "BExItemText", "BExItemMessageList", "BExWorkbookProperties"},
        New String() {"xxxBEx Analysis Toolboxxxx", "BExSplash", "BExOpen", "BExSave", "BExRefresh", "BExRefreshVariables", "BExTools", "BExStatus",
            "BExConnectionConnected", "BExConnectionDisconnected", "BExAbout"}}

    Public Sub Workbook_Open()
        ' The toolbar templates the add-in renames and fills: one button per control name.
        For Each lToolbar In cToolbars
            Dim lBar As Object = Application.CommandBars.Add(Name:=lToolbar(0), Position:=1, Temporary:=True)
            For Each lButton In lToolbar.Skip(1)
                lBar.Controls.Add(Type:=1).Caption = lButton
            Next
        Next
        BEx = CreateObject("dramevel.bi.et.analyzer.addin.BExConnect")
        BEx.ExcelInterface.SetExcel(Application)
        App = Application
    End Sub

    Public Sub Workbook_BeforeClose(ByRef Cancel As Boolean)
        BEx.ExcelInterface.Close()
    End Sub

    Private Sub App_WorkbookOpen(ByVal Wb As Excel.Workbook) Handles App.WorkbookOpen
        BEx.ExcelInterface.WorkbookOpen(Wb)
    End Sub

    Private Sub App_WorkbookActivate(ByVal Wb As Excel.Workbook) Handles App.WorkbookActivate
        BEx.ExcelInterface.WorkbookActivate(Wb)
    End Sub

    Private Sub App_NewWorkbook(ByVal Wb As Excel.Workbook) Handles App.NewWorkbook
        BEx.ExcelInterface.WorkbookNew(Wb)
    End Sub

    Private Sub App_WorkbookBeforeClose(ByVal Wb As Excel.Workbook, ByRef Cancel As Boolean) Handles App.WorkbookBeforeClose
        BEx.ExcelInterface.WorkbookBeforeClose(Wb, Cancel)
    End Sub

    Private Sub App_WorkbookBeforeSave(ByVal Wb As Excel.Workbook, ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles App.WorkbookBeforeSave
        BEx.ExcelInterface.WorkbookBeforeSave(Wb, Cancel, SaveAsUI)
    End Sub

    Private Sub App_SheetActivate(ByVal Sh As Object) Handles App.SheetActivate
        BEx.ExcelInterface.SheetActivate(Sh)
    End Sub

    Private Sub App_SheetChange(ByVal Sh As Object, ByVal Target As Excel.Range) Handles App.SheetChange
        BEx.ExcelInterface.SheetChange(Sh, Target)
    End Sub

    Private Sub App_SheetSelectionChange(ByVal Sh As Object, ByVal Target As Excel.Range) Handles App.SheetSelectionChange
        BEx.ExcelInterface.SheetSelectionChange(Sh, Target)
    End Sub

    Private Sub App_SheetBeforeDoubleClick(ByVal Sh As Object, ByVal Target As Excel.Range, ByRef Cancel As Boolean) Handles App.SheetBeforeDoubleClick
        BEx.ExcelInterface.SheetBeforeDoubleClick(Sh, Target, Cancel)
    End Sub

    Private Sub App_SheetBeforeRightClick(ByVal Sh As Object, ByVal Target As Excel.Range, ByRef Cancel As Boolean) Handles App.SheetBeforeRightClick
        BEx.ExcelInterface.SheetBeforeRightClick(Sh, Target, Cancel)
    End Sub

End Module
