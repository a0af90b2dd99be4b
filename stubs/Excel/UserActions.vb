''' <summary>
''' Excel stand-in: the user's actions, one a line, as "help" lists them. Cells are given in
''' A1 form, with the sheet (Sheet1!B2, 'My sheet'!B2) or on the active sheet.
''' </summary>
Friend NotInheritable Class UserActions

    Private Const cHelp As String =
        "menu <caption>/<caption>/...   click an entry of the menu bar (popups open on the way)" & vbLf &
        "button <toolbar> <caption>     click a toolbar button (by caption or tooltip)" & vbLf &
        "choose <caption>               the entry to take in the next popup or context menu" & vbLf &
        "click <shape> [<entry>]        click a shape or Forms control of the active sheet (a drop-down's entry)" & vbLf &
        "select <cells>                 select cells (Sheet1!B2:C3)" & vbLf &
        "type <cell> <value>            type a value or =formula into a cell" & vbLf &
        "rightclick <cell>              right-click a cell" & vbLf &
        "doubleclick <cell>             double-click a cell" & vbLf &
        "drag <cell> <cell>             drag with the left mouse button from a cell to another" & vbLf &
        "print [<sheet>]                the used range and shapes of a sheet as text" & vbLf &
        "open <file> | save [<file>] | close | quit" & vbLf &
        "form | fill <field> <value> | press <button>   the open dialog: its fields, fill one (a tab: its page; a grid: <row> <column> <value>), press a button (a field: <entry> of its context menu)"

    Friend Shared Sub Perform(ByVal iExcel As Application, ByVal iLine As String)
        Dim lSpace As Integer = iLine.IndexOf(" "c)
        Dim lVerb As String = If(lSpace < 0, iLine, iLine.Substring(0, lSpace)).ToLowerInvariant()
        Dim lRest As String = If(lSpace < 0, "", iLine.Substring(lSpace + 1).Trim())
        Dim lBook As Workbook = iExcel.ActiveWorkbook
        If lBook Is Nothing AndAlso {"print", "save", "close"}.Contains(lVerb) Then
            Program.Log("no workbook is open")
            Return
        End If
        Select Case lVerb
            Case "help" : Program.Log(cHelp)
            Case "menu" : ClickMenu(iExcel, lRest)
            Case "button" : ClickButton(iExcel, lRest)
            Case "choose"
                Program.Choice = lRest
                Program.Log("the next menu takes '" & lRest & "'")
            Case "click" : ClickShape(iExcel, lRest)
            Case "select"
                SelectCells(CellsOf(iExcel, lRest))
            Case "type" : TypeInto(iExcel, lRest)
            Case "rightclick", "doubleclick"
                Dim lCell As Range = CellsOf(iExcel, lRest)
                Dim lTarget As Range = lCell
                If lVerb = "rightclick" AndAlso lCell.Worksheet.SelectionAreas.Any(Function(a) a.Contains(lCell.AreaList(0))) Then lTarget = lCell.Worksheet.SelectionRange Else SelectCells(lCell)
                Dim lCancel As Boolean = If(lVerb = "rightclick", iExcel.OnSheetBeforeRightClick(lCell.Worksheet, lTarget), iExcel.OnSheetBeforeDoubleClick(lCell.Worksheet, lTarget))
                Program.Log(lVerb & " " & lTarget.Address(External:=True) & If(lCancel, ": handled by the add-in", If(lVerb = "rightclick", ": Excel's own cell menu (not modelled)", ": cell edit mode")))
            Case "drag" : Drag(iExcel, lRest)
            Case "print" : Print(If(lRest = "", CType(iExcel.ActiveSheet, Worksheet), lBook.Worksheets(lRest)))
            Case "open"
                Program.Log("opened " & iExcel.Workbooks.Open(lRest).FullName)
            Case "save"
                If lRest = "" Then lBook.Save() Else If Not iExcel.OnWorkbookBeforeSave(lBook, True) Then lBook.SaveFile(lRest) ' Save As: the user names the file
                Program.Log(If(lBook.Saved, "saved " & lBook.FullName, "not saved"))
            Case "close"
                Program.Log(If(lBook.CloseBook(), "closed " & lBook.Name, lBook.Name & " stays open"))
            Case "quit"
                iExcel.Quit()
                If Not iExcel.HasQuit Then Program.Log("quit cancelled")
            Case "form" : ShowForm()
            Case "fill" : Fill(lRest)
            Case "press" : Press(lRest)
            Case Else : Program.Log("unknown action '" & lVerb & "' (help lists them)")
        End Select
    End Sub

#Region "Cells"
    ''' <summary>Splits "Sheet1!B2 rest" or "'My sheet'!B2 rest" into the cells and the rest.</summary>
    Private Shared Function SplitCells(ByVal iText As String, ByRef eRest As String) As String
        Dim lEnd As Integer = If(iText.StartsWith("'"), iText.IndexOf("'!") + 2, 0)
        lEnd = iText.IndexOf(" "c, Math.Max(lEnd, 0))
        If lEnd < 0 Then lEnd = iText.Length
        eRest = iText.Substring(lEnd).Trim()
        Return iText.Substring(0, lEnd)
    End Function

    Private Shared Function CellsOf(ByVal iExcel As Application, ByVal iText As String) As Range
        Return CType(iExcel.Range(SplitCells(iText, Nothing)), Range)
    End Function

    Private Shared Sub SelectCells(ByVal iCells As Range)
        iCells.Worksheet.Activate()
        iCells.Worksheet.SelectCells(iCells)
        Program.Log("selected " & iCells.Address(External:=True))
    End Sub

    Private Shared Sub TypeInto(ByVal iExcel As Application, ByVal iText As String)
        Dim lValue As String = ""
        Dim lCell As Range = CType(iExcel.Range(SplitCells(iText, lValue)), Range)
        lCell = lCell.MergeArea
        SelectCells(lCell)
        Dim lSheet As Worksheet = lCell.Worksheet
        Dim r As Integer = lCell.Row, c As Integer = lCell.Column
        Dim lOld As Cell = lSheet.CellAt(r, c)?.Clone()
        lCell.Value = lValue
        iExcel.SetUndo(Sub()
                           Dim lKey As Long = CLng(r) * (Area.MaxColumn + 1) + c
                           If lOld Is Nothing Then lSheet.CellStore.Remove(lKey) Else lSheet.CellStore(lKey) = lOld
                           iExcel.OnSheetChange(lSheet, New Range(lSheet, New Area(r, c, r, c)))
                       End Sub)
        Program.Log("typed '" & lValue & "' into " & lCell.Address(External:=True) & ": " & lCell.Text)
    End Sub

    ''' <summary>
    ''' The pointer goes to the middle of each cell, and the window gets button down, a move and
    ''' button up, sent through the window system to the procedure that holds the window.
    ''' </summary>
    Private Shared Sub Drag(ByVal iExcel As Application, ByVal iText As String)
        Dim lTo As String = ""
        Dim lFrom As Range = CType(iExcel.Range(SplitCells(iText, lTo)), Range)
        Dim lTarget As Range = CType(iExcel.Range(lTo), Range)
        Dim lWindow As Window = lFrom.Worksheet.Parent.Window
        lFrom.Worksheet.Activate()
        ' A user's drag sends many mouse moves between button down and button up. Here a single
        ' WM_MOUSEMOVE lands straight on the target cell, so a handler of the window's messages
        ' sees none of the cells in between.
        User32.SendMessageA(lWindow.Hwnd, &H201, 1, PointAt(iExcel, lWindow, lFrom)) ' WM_LBUTTONDOWN, MK_LBUTTON
        User32.SendMessageA(lWindow.Hwnd, &H200, 1, PointAt(iExcel, lWindow, lTarget)) ' WM_MOUSEMOVE
        User32.SendMessageA(lWindow.Hwnd, &H202, 0, PointAt(iExcel, lWindow, lTarget)) ' WM_LBUTTONUP
        Program.Log("dragged " & lFrom.Address(External:=True) & " to " & lTarget.Address(External:=True))
    End Sub

    ''' <summary>Puts the pointer on the middle of the cell; returns the point in the window as a message's lParam.</summary>
    Private Shared Function PointAt(ByVal iExcel As Application, ByVal iWindow As Window, ByVal iCell As Range) As Integer
        ' This conversion differs from Excel's own window. Points become pixels at a fixed 0.75
        ' point a pixel, scaled by Zoom, with cell A1 at the window's top left corner. Excel
        ' converts with the screen's resolution and offsets cells by its row and column headings
        ' and by the scroll position, none of which this stub applies.
        Dim lScale As Double = iWindow.Zoom / 75
        Dim lPoint As New System.Drawing.Point(CInt((iCell.Left + iCell.Width / 2) * lScale), CInt((iCell.Top + iCell.Height / 2) * lScale))
        System.Windows.Forms.Cursor.Position = iExcel.Window.PointToScreen(lPoint)
        Return lPoint.Y << 16 Or lPoint.X
    End Function

    Private Shared Sub Print(ByVal iSheet As Worksheet)
        Dim lUsed As Area = iSheet.UsedRange.AreaList(0)
        Program.Log(iSheet.Parent.Name & " " & iSheet.Name & " " & lUsed.ToA1())
        For r As Integer = lUsed.R1 To lUsed.R2
            Dim lRow As Integer = r
            Program.Log(r & ": " & String.Join(" | ", Enumerable.Range(lUsed.C1, lUsed.Columns).Select(Function(c) If(iSheet.CellAt(lRow, c)?.Text, "").Replace(vbLf, "\n"))))
        Next
        For Each s In iSheet.ShapeList.Where(Function(x) x.IsVisible)
            Dim lState As String = If(s.ListItems.Count > 0, " [" & String.Join(", ", s.ListItems) & "] #" & s.DrawingObject.ListIndex, If(s.Kind = ShapeKind.CheckBox OrElse s.Kind = ShapeKind.OptionButton, If(s.ControlValue = 1, " on", " off"), ""))
            Program.Log("shape " & s.Name & " (" & s.Kind.ToString() & ") at " & s.TopLeftCell.Address(False, False) & ": " & s.Text & lState)
        Next
    End Sub
#End Region

#Region "Menus, toolbars, shapes"
    Private Shared Sub ClickMenu(ByVal iExcel As Application, ByVal iPath As String)
        Dim lBar As CommandBar = iExcel.CommandBars(1)
        Dim lParts() As String = iPath.Split("/"c)
        For i As Integer = 0 To lParts.Length - 1
            Dim lControl As CommandBarControl = lBar.Controls.Find(lParts(i).Trim())
            If lControl Is Nothing Then
                Program.Log("no menu entry '" & lParts(i).Trim() & "'; there are: " & String.Join(" | ", lBar.Controls.Items.Where(Function(x) x.Visible).Select(Function(x) x.Caption)))
                Return
            End If
            If i = lParts.Length - 1 OrElse lControl.SubBar Is Nothing Then
                lControl.Click()
                Return
            End If
            If Not lControl.Enabled Then
                Program.Log("'" & lControl.Caption & "' is disabled")
                Return
            End If
            If lControl.OnAction <> "" Then iExcel.RunMacro(lControl.OnAction, New Object() {}, New Object() {lControl.Position, lBar.Name})
            lBar = lControl.SubBar
        Next
    End Sub

    Private Shared Sub ClickButton(ByVal iExcel As Application, ByVal iText As String)
        Dim lBar As CommandBar = iExcel.CommandBars.Items.Where(Function(b) iText.StartsWith(b.Name & " ", StringComparison.OrdinalIgnoreCase)).OrderByDescending(Function(b) b.Name.Length).FirstOrDefault()
        If lBar Is Nothing Then
            Program.Log("no toolbar for '" & iText & "'; there are: " & String.Join(" | ", iExcel.CommandBars.Items.Where(Function(b) b.Position <> 5).Select(Function(b) b.Name)))
            Return
        End If
        Dim lCaption As String = iText.Substring(lBar.Name.Length).Trim()
        Dim lControl As CommandBarControl = If(lBar.Controls.Find(lCaption), lBar.Controls.Items.FirstOrDefault(Function(c) String.Equals(c.TooltipText, lCaption, StringComparison.OrdinalIgnoreCase)))
        If lControl Is Nothing Then
            Program.Log("no button '" & lCaption & "' on " & lBar.Name & "; there are: " & String.Join(" | ", lBar.Controls.Items.Where(Function(c) c.Visible).Select(Function(c) c.Caption & " (" & c.TooltipText & ")")))
            Return
        End If
        lControl.Click()
    End Sub

    ''' <summary>Clicks a shape of the active sheet: a drop-down takes the entry given, a check box toggles, an option button turns on; then its macro runs with the shape's name as Application.Caller.</summary>
    Private Shared Sub ClickShape(ByVal iExcel As Application, ByVal iText As String)
        Dim lSheet As Worksheet = CType(iExcel.ActiveSheet, Worksheet)
        Dim lShape As Shape = lSheet.ShapeList.Where(Function(s) s.IsVisible AndAlso iText.StartsWith(s.Name, StringComparison.OrdinalIgnoreCase)).OrderByDescending(Function(s) s.Name.Length).FirstOrDefault()
        If lShape Is Nothing Then
            Program.Log("no shape '" & iText & "' on " & lSheet.Name & "; there are: " & String.Join(" | ", lSheet.ShapeList.Where(Function(s) s.IsVisible).Select(Function(s) s.Name)))
            Return
        End If
        Dim lEntry As String = iText.Substring(lShape.Name.Length).Trim()
        Select Case lShape.Kind
            Case ShapeKind.DropDown
                Dim i As Integer = lShape.ListItems.FindIndex(Function(t) String.Equals(t, lEntry, StringComparison.OrdinalIgnoreCase))
                If i < 0 AndAlso Not Integer.TryParse(lEntry, i) Then
                    Program.Log("no entry '" & lEntry & "' in " & lShape.Name & ": " & String.Join(" | ", lShape.ListItems))
                    Return
                End If
                lShape.DrawingObject.ListIndex = If(i < 0, 0, i + 1)
            Case ShapeKind.CheckBox
                lShape.DrawingObject.Value = If(lShape.ControlValue = 1, -4146, 1)
            Case ShapeKind.OptionButton
                lShape.DrawingObject.Value = 1
        End Select
        Program.Log("clicked " & lShape.Name & If(lShape.OnAction = "", "", " (" & lShape.OnAction & ")"))
        If lShape.OnAction <> "" Then iExcel.RunMacro(lShape.OnAction, New Object() {}, lShape.Name)
    End Sub
#End Region

#Region "Dialogs"
    ''' <summary>The modal dialog that waits for the user, if any.</summary>
    Friend Shared Function ModalForm() As Form
        Return System.Windows.Forms.Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not IsClosing(f))
    End Function

    ''' <summary>Whether a dialog is still closing: the code after it runs before the dialog under it waits again.</summary>
    Friend Shared Function DialogClosing() As Boolean
        Return System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Modal AndAlso f.Visible AndAlso IsClosing(f))
    End Function

    ''' <summary>A dialog whose result is set closes. Mono keeps the result of an earlier ShowDialog of the form; its field closing tells.</summary>
    Private Shared Function IsClosing(ByVal iForm As Form) As Boolean
        Dim lClosing As FieldInfo = GetType(Form).GetField("closing", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(lClosing Is Nothing, iForm.DialogResult <> DialogResult.None, CBool(lClosing.GetValue(iForm)))
    End Function

    Private Shared Function ActiveForm() As Form
        Return If(ModalForm(), System.Windows.Forms.Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso TypeOf f IsNot MainWindow))
    End Function

    Private Shared Iterator Function AllControls(ByVal iParent As Control) As IEnumerable(Of Control)
        For Each c As Control In iParent.Controls
            Yield c
            For Each d In AllControls(c) : Yield d : Next
        Next
    End Function

    ''' <summary>A field's name as form shows it; a field without a name (an input box's) goes by its kind.</summary>
    Private Shared Function FieldName(ByVal iControl As Control) As String
        Return If(iControl.Name = "", iControl.GetType().Name, iControl.Name)
    End Function

    ''' <summary>A control of the open dialog, by name, text or accessible name (the &amp; does not matter); a visible one first.</summary>
    Private Shared Function FindControl(ByVal iText As String, ByRef eRest As String) As Control
        Dim lForm As Form = ActiveForm()
        If lForm Is Nothing Then Return Nothing
        Dim lKeys As Func(Of Control, IEnumerable(Of String)) = Function(c) {FieldName(c), c.Text.Replace("&", ""), c.AccessibleName}
        Dim lBest As Control = Nothing, lBestKey As String = ""
        For Each c In AllControls(lForm).OrderBy(Function(x) If(x.Visible, 0, 1))
            For Each k In lKeys(c)
                If Not String.IsNullOrEmpty(k) AndAlso k.Length > lBestKey.Length AndAlso (String.Equals(iText, k, StringComparison.OrdinalIgnoreCase) OrElse iText.StartsWith(k & " ", StringComparison.OrdinalIgnoreCase)) Then
                    lBest = c : lBestKey = k
                End If
            Next
        Next
        eRest = If(lBest Is Nothing, "", iText.Substring(lBestKey.Length).Trim())
        Return lBest
    End Function

    Private Shared Sub ShowForm()
        Dim lForm As Form = ActiveForm()
        If lForm Is Nothing Then
            Program.Log("no dialog is open")
            Return
        End If
        Program.Log("dialog '" & lForm.Text & "'")
        Dim lMessage As Object = lForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(lForm) ' a message box draws its text
        If lMessage IsNot Nothing Then Program.Log("  " & CStr(lMessage).Replace(vbCr, vbLf).Replace(vbLf, vbLf & "  "))
        For Each c In AllControls(lForm).Where(Function(x) x.Visible AndAlso (TypeOf x Is ButtonBase OrElse TypeOf x Is TextBoxBase OrElse TypeOf x Is ListControl OrElse TypeOf x Is Label OrElse TypeOf x Is NumericUpDown OrElse TypeOf x Is ListView OrElse TypeOf x Is TabControl OrElse TypeOf x Is DataGrid))
            Dim lState As String = If(TypeOf c Is CheckBox, If(CType(c, CheckBox).Checked, " [on]", " [off]"), If(TypeOf c Is RadioButton, If(CType(c, RadioButton).Checked, " [on]", " [off]"), ""))
            If TypeOf c Is ComboBox Then lState = " [" & String.Join(", ", CType(c, ComboBox).Items.Cast(Of Object)().Select(AddressOf CType(c, ComboBox).GetItemText)) & "]"
            If TypeOf c Is ListView Then lState = " [" & String.Join(", ", CType(c, ListView).Items.Cast(Of ListViewItem)().Select(Function(i) String.Join(": ", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(t) t.Text)))) & "]"
            If TypeOf c Is TabControl Then lState = " [" & String.Join(", ", CType(c, TabControl).TabPages.Cast(Of TabPage)().Select(Function(t) t.Text)) & "]"
            If TypeOf c Is DataGrid Then lState = " [" & String.Join(", ", GridRows(CType(c, DataGrid))) & "]"
            If TypeOf c Is ListBox Then lState = " [" & String.Join(", ", CType(c, ListBox).Items.Cast(Of Object)().Select(AddressOf CType(c, ListBox).GetItemText)) & "]"
            Program.Log("  " & c.GetType().Name & " " & FieldName(c) & " '" & c.Text & "'" & lState & If(c.Enabled, "", " (disabled)"))
        Next
    End Sub

    ''' <summary>The rows of a grid's data, the cells of a row joined by ": ".</summary>
    Private Shared Function GridRows(ByVal iGrid As DataGrid) As IEnumerable(Of String)
        If iGrid.DataSource Is Nothing Then Return New String() {}
        Dim lRows As CurrencyManager = CType(iGrid.BindingContext(iGrid.DataSource, iGrid.DataMember), CurrencyManager)
        Dim lColumns = lRows.GetItemProperties().Cast(Of ComponentModel.PropertyDescriptor)()
        Return Enumerable.Range(0, lRows.Count).Select(Function(r) String.Join(": ", lColumns.Select(Function(p) Convert.ToString(p.GetValue(lRows.List(r))))))
    End Function

    Private Shared Sub Fill(ByVal iText As String)
        Dim lValue As String = ""
        Dim lControl As Control = FindControl(iText, lValue)
        If lControl Is Nothing Then
            Program.Log("no field '" & iText & "' (form lists them)")
            Return
        End If
        Dim lOn As Boolean = {"on", "true", "yes", "x", "1"}.Contains(lValue.ToLowerInvariant())
        If TypeOf lControl Is CheckBox Then
            CType(lControl, CheckBox).Checked = lOn
        ElseIf TypeOf lControl Is RadioButton Then
            CType(lControl, RadioButton).Checked = lOn
        ElseIf TypeOf lControl Is NumericUpDown Then
            CType(lControl, NumericUpDown).Value = CDec(lValue)
        ElseIf TypeOf lControl Is TabControl Then
            CType(lControl, TabControl).SelectedTab = CType(lControl, TabControl).TabPages.Cast(Of TabPage)().First(Function(t) String.Equals(t.Text.Replace("&", ""), lValue, StringComparison.OrdinalIgnoreCase))
        ElseIf TypeOf lControl Is DataGrid Then ' "<row> <column> <value>": the cell takes the value, as the cell's editor writes it
            Dim lCell() As String = lValue.Split({" "c}, 3)
            CType(lControl, DataGrid)(CInt(lCell(0)), CInt(lCell(1))) = If(lCell.Length > 2, lCell(2), "")
        ElseIf TypeOf lControl Is ListView OrElse TypeOf lControl Is CheckedListBox Then ' "<entry> on|off": the entry's check box
            Dim lEntry As String = lValue.Substring(0, Math.Max(lValue.LastIndexOf(" "c), 0))
            Dim lTick As Boolean = lValue.EndsWith(" on", StringComparison.OrdinalIgnoreCase)
            If TypeOf lControl Is ListView Then
                CType(lControl, ListView).Items.Cast(Of ListViewItem)().First(Function(i) i.Text = lEntry).Checked = lTick
            Else
                CType(lControl, CheckedListBox).SetItemChecked(CType(lControl, CheckedListBox).FindString(lEntry), lTick) ' the first entry that starts so
            End If
        ElseIf TypeOf lControl Is ListControl AndAlso CallByName(lControl, "FindStringExact", CallType.Method, lValue) >= 0 Then
            CType(lControl, ListControl).SelectedIndex = CInt(CallByName(lControl, "FindStringExact", CallType.Method, lValue))
        Else
            lControl.Text = lValue
        End If
        Program.Log("filled " & FieldName(lControl) & " with '" & lValue & "'")
    End Sub

    Private Shared Sub Press(ByVal iText As String)
        Dim lRest As String = ""
        Dim lField As Control = FindControl(iText, lRest)
        Dim lButton As ButtonBase = TryCast(lField, ButtonBase)
        If lButton Is Nothing AndAlso lField IsNot Nothing AndAlso lField.ContextMenu IsNot Nothing Then ' a field's context menu: it opens on the field, the entry is clicked
            Dim lMenu As ContextMenu = lField.ContextMenu
            GetType(ContextMenu).GetField("src_control", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(lMenu, lField)
            GetType(ContextMenu).GetMethod("OnPopup", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lMenu, {EventArgs.Empty})
            Dim lEntry As MenuItem = lMenu.MenuItems.Cast(Of MenuItem)().FirstOrDefault(Function(m) m.Enabled AndAlso String.Equals(m.Text.Replace("&", ""), lRest, StringComparison.OrdinalIgnoreCase))
            Program.Log(If(lEntry Is Nothing, "no entry '" & lRest & "' in the context menu of " & lField.Name & "; there are: " & String.Join(" | ", lMenu.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text)), "took '" & lRest & "' in the context menu of " & lField.Name))
            lEntry?.PerformClick()
            Return
        End If
        If lButton Is Nothing Then
            Program.Log("no button '" & iText & "' (form lists them)")
            Return
        End If
        Program.Log("pressed " & FieldName(lButton) & " '" & lButton.Text & "'")
        If TypeOf lButton Is Button Then CType(lButton, Button).PerformClick() Else lButton.GetType().GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lButton, {EventArgs.Empty})
    End Sub
#End Region

End Class
