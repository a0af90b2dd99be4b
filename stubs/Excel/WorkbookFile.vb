''' <summary>
''' Excel stand-in: the stand-in's own workbook file, plain XML: sheets with their cells
''' (values, formulas, styles, formats), layout, shapes and scripts; styles, palette, names,
''' document properties, custom XML parts and macro modules of the workbook.
''' </summary>
Friend NotInheritable Class WorkbookFile

    Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

    Friend Shared Sub Save(ByVal iBook As Workbook, ByVal iPath As String)
        ' The format attribute only records FileFormat: the file is always this plain XML, whereas
        ' Excel writes a saved workbook in the file format that value names.
        Dim lRoot As New XElement("workbook", New XAttribute("format", iBook.FileFormat), New XAttribute("protectStructure", iBook.ProtectStructure),
            New XAttribute("activeSheet", If(iBook.ActiveWorksheet?.Name, "")),
            New XElement("colors", String.Join(",", Enumerable.Range(1, 56).Select(Function(i) iBook.Colors(i)))))
        For Each s In iBook.Styles.Items
            Dim lStyle As New XElement("style", New XAttribute("name", s.Name), New XAttribute("addIndent", s.AddIndent), New XAttribute("interior", s.Interior.ColorIndex),
                New XAttribute("font", s.Font.Name), New XAttribute("size", s.Font.Size.ToString(Invariant)), New XAttribute("bold", s.Font.Bold), New XAttribute("italic", s.Font.Italic),
                New XAttribute("underline", s.Font.Underline), New XAttribute("subscript", s.Font.Subscript), New XAttribute("superscript", s.Font.Superscript), New XAttribute("color", s.Font.ColorIndex))
            For Each b In s.Borders.Edges
                lStyle.Add(New XElement("border", New XAttribute("index", b.Key), New XAttribute("lineStyle", b.Value.LineStyle), New XAttribute("color", b.Value.ColorIndex)))
            Next
            lRoot.Add(lStyle)
        Next
        For Each n In iBook.Names.Items
            lRoot.Add(New XElement("name", New XAttribute("name", n.Name), New XAttribute("value", n.Value), New XAttribute("comment", n.Comment)))
        Next
        For Each p In iBook.BuiltinProperties.Items.Concat(iBook.CustomDocumentProperties.Items)
            lRoot.Add(New XElement("property", New XAttribute("builtin", iBook.BuiltinProperties.Items.Contains(p)), New XAttribute("name", p.Name), New XAttribute("type", p.Type), ToText(p.Value)))
        Next
        For Each x In iBook.CustomXMLParts.Items : lRoot.Add(New XElement("xmlpart", x.XML)) : Next
        For Each m In iBook.VBProject.Modules
            lRoot.Add(New XElement("module", New XAttribute("name", m.Name), New XAttribute("type", m.Type), String.Join(vbLf, m.CodeModule.LineList)))
        Next
        For Each r In iBook.VBProject.ReferenceList : lRoot.Add(New XElement("reference", r)) : Next
        For Each lSheet In iBook.SheetList : lRoot.Add(SaveSheet(lSheet)) : Next
        lRoot.Save(iPath)
    End Sub

    Private Shared Function SaveSheet(ByVal iSheet As Worksheet) As XElement
        Dim lSheet As New XElement("sheet", New XAttribute("name", iSheet.Name), New XAttribute("codeName", iSheet.CodeName), New XAttribute("visible", iSheet.Visible),
            New XAttribute("rightToLeft", iSheet.DisplayRightToLeft), New XAttribute("protectContents", iSheet.ProtectContents), New XAttribute("protectDrawing", iSheet.ProtectDrawingObjects),
            New XAttribute("password", If(iSheet.Password, "")), New XAttribute("selection", iSheet.SelectionRange.Address(False, False)), New XAttribute("activeRow", iSheet.ActiveRow),
            New XAttribute("activeColumn", iSheet.ActiveColumn), New XAttribute("shapeCount", iSheet.ShapeCount), New XAttribute("printArea", iSheet.PageSetup.PrintArea),
            New XAttribute("printTitleRows", iSheet.PageSetup.PrintTitleRows), New XAttribute("printTitleColumns", iSheet.PageSetup.PrintTitleColumns))
        For Each c In iSheet.ColumnWidths.Keys.Union(iSheet.HiddenColumns)
            lSheet.Add(New XElement("column", New XAttribute("index", c), New XAttribute("width", If(iSheet.ColumnWidths.ContainsKey(c), iSheet.ColumnWidths(c), Worksheet.DefaultColumnWidth).ToString(Invariant)), New XAttribute("hidden", iSheet.HiddenColumns.Contains(c))))
        Next
        For Each r In iSheet.RowHeights.Keys.Union(iSheet.HiddenRows)
            lSheet.Add(New XElement("row", New XAttribute("index", r), New XAttribute("height", If(iSheet.RowHeights.ContainsKey(r), iSheet.RowHeights(r), Worksheet.DefaultRowHeight).ToString(Invariant)), New XAttribute("hidden", iSheet.HiddenRows.Contains(r))))
        Next
        For Each m In iSheet.Merges : lSheet.Add(New XElement("merge", m.ToA1(False, False))) : Next
        For Each p In iSheet.CellStore.Where(Function(x) Not x.Value.IsEmpty)
            Dim c As Cell = p.Value
            Dim lCell As New XElement("cell", New XAttribute("r", Worksheet.RowOf(p.Key)), New XAttribute("c", Worksheet.ColumnOf(p.Key)), New XAttribute("style", c.Style),
                New XAttribute("format", c.NumberFormat), New XAttribute("indent", c.IndentLevel), New XAttribute("wrap", c.WrapText), New XAttribute("locked", c.Locked))
            If c.Value IsNot Nothing Then lCell.Add(New XAttribute("type", TypeCode(c.Value)), New XAttribute("value", ToText(c.Value)))
            If c.Formula IsNot Nothing Then lCell.Add(New XAttribute("formula", c.Formula))
            If c.Comment IsNot Nothing Then lCell.Add(New XAttribute("comment", c.Comment.Text()))
            lSheet.Add(lCell)
        Next
        For Each s In iSheet.ShapeList
            lSheet.Add(New XElement("shape", New XAttribute("kind", s.Kind), New XAttribute("name", s.Name), New XAttribute("left", s.Left.ToString(Invariant)), New XAttribute("top", s.Top.ToString(Invariant)),
                New XAttribute("width", s.Width.ToString(Invariant)), New XAttribute("height", s.Height.ToString(Invariant)), New XAttribute("rotation", s.Rotation.ToString(Invariant)),
                New XAttribute("visible", s.IsVisible), New XAttribute("onAction", s.OnAction), New XAttribute("placement", s.Placement), New XAttribute("text", s.Text),
                New XAttribute("picture", If(s.PictureFile, "")), New XAttribute("flips", s.Flips), New XAttribute("value", s.ControlValue), New XAttribute("lockAspectRatio", s.LockAspectRatio),
                New XAttribute("locked", s.Locked), New XAttribute("print", s.ControlFormat.PrintObject), s.ListItems.Select(Function(t) New XElement("item", t))))
        Next
        For Each s In iSheet.ScriptList : lSheet.Add(New XElement("script", New XAttribute("id", s.Id), s.ScriptText)) : Next
        For Each h In iSheet.HyperlinkList : lSheet.Add(New XElement("hyperlink", New XAttribute("cell", h(0)), New XAttribute("address", h(1)), New XAttribute("tip", h(2)))) : Next
        Return lSheet
    End Function

    Private Shared Function TypeCode(ByVal iValue As Object) As String
        If TypeOf iValue Is Double Then Return "n"
        If TypeOf iValue Is Boolean Then Return "b"
        If TypeOf iValue Is Date Then Return "d"
        Return "s"
    End Function

    Private Shared Function ToText(ByVal iValue As Object) As String
        If TypeOf iValue Is Double Then Return CDbl(iValue).ToString("R", Invariant)
        If TypeOf iValue Is Date Then Return CDate(iValue).ToString("o", Invariant)
        Return If(iValue Is Nothing, "", Convert.ToString(iValue, Invariant))
    End Function

    Private Shared Function FromText(ByVal iType As String, ByVal iText As String) As Object
        Select Case iType
            Case "n" : Return Double.Parse(iText, Invariant)
            Case "b" : Return Boolean.Parse(iText)
            Case "d" : Return Date.Parse(iText, Invariant, DateTimeStyles.RoundtripKind)
        End Select
        Return iText
    End Function

    Private Shared Function Int(ByVal iText As String, Optional ByVal iDefault As Integer = 0) As Integer
        Return If(iText Is Nothing, iDefault, CInt(iText))
    End Function

    Private Shared Function Num(ByVal iText As String, ByVal iDefault As Double) As Double
        Return If(iText Is Nothing, iDefault, Double.Parse(iText, Invariant))
    End Function

    Private Shared Function Bool(ByVal iText As String, Optional ByVal iDefault As Boolean = False) As Boolean
        Return If(iText Is Nothing, iDefault, CBool(iText))
    End Function

    ''' <summary>Reads a workbook file; what it leaves out takes Excel's defaults, and a file with no sheets gives one empty sheet.</summary>
    Friend Shared Function Load(ByVal iApplication As Application, ByVal iPath As String) As Workbook
        Dim lRoot As XElement
        Try
            lRoot = XElement.Load(iPath)
        Catch ex As System.Xml.XmlException
            Throw ExcelError.Com("'" & iPath & "' is no workbook file of the stand-in: " & ex.Message)
        End Try
        Dim lBook As New Workbook(iApplication, IO.Path.GetFileName(iPath), Not lRoot.Elements("sheet").Any())
        lBook.FileFormat = Int(lRoot.@format, 51)
        lBook.ProtectStructure = Bool(lRoot.@protectStructure)
        If lRoot.Element("colors") IsNot Nothing Then lBook.Colors = lRoot.Element("colors").Value.Split(","c).Select(Function(t) CObj(CInt(t))).ToArray()
        For Each e In lRoot.Elements("style")
            Dim s As Style = If(lBook.Styles.Find(e.@name), lBook.Styles.Add(e.@name))
            s.AddIndent = Bool(e.@addIndent) : s.Interior.ColorIndex = Int(e.@interior, -4142)
            s.Font.Name = If(e.@font, "Arial") : s.Font.Size = Num(e.@size, 10) : s.Font.Bold = Bool(e.@bold) : s.Font.Italic = Bool(e.@italic)
            s.Font.Underline = Int(e.@underline, -4142) : s.Font.Subscript = Bool(e.@subscript) : s.Font.Superscript = Bool(e.@superscript) : s.Font.ColorIndex = Int(e.@color, -4105)
            For Each b In e.Elements("border")
                s.Borders(CInt(b.@index)).LineStyle = Int(b.@lineStyle, -4142)
                s.Borders(CInt(b.@index)).ColorIndex = Int(b.@color, -4105)
            Next
        Next
        For Each e In lRoot.Elements("name")
            lBook.Names.Items.Add(New Name(lBook, e.@name) With {.Value = e.@value, .Comment = If(e.@comment, "")})
        Next
        For Each e In lRoot.Elements("property")
            If Bool(e.@builtin) Then
                Dim p As DocumentProperty = lBook.BuiltinProperties.Find(e.@name)
                If p IsNot Nothing Then p.Value = e.Value
            Else
                lBook.CustomDocumentProperties.Add(e.@name, False, Int(e.@type, 4), e.Value)
            End If
        Next
        For Each e In lRoot.Elements("xmlpart") : lBook.CustomXMLParts.Add(e.Value) : Next
        For Each e In lRoot.Elements("module")
            Dim m As New VBComponent(Int(e.@type, 1)) With {.Name = e.@name}
            If e.Value <> "" Then m.CodeModule.AddFromString(e.Value)
            lBook.VBProject.Modules.Add(m)
        Next
        For Each e In lRoot.Elements("reference") : lBook.VBProject.ReferenceList.Add(e.Value) : Next
        For Each e In lRoot.Elements("sheet") : lBook.SheetList.Add(LoadSheet(lBook, e)) : Next
        lBook.ActiveWorksheet = If(lBook.SheetList.FirstOrDefault(Function(s) s.Name = lRoot.@activeSheet AndAlso s.Visible = -1), lBook.SheetList.First())
        Return lBook
    End Function

    Private Shared Function LoadSheet(ByVal iBook As Workbook, ByVal iElement As XElement) As Worksheet
        Dim lSheet As New Worksheet(iBook, iElement.@name) With {.CodeName = If(iElement.@codeName, iElement.@name), .Visible = Int(iElement.@visible, -1),
            .DisplayRightToLeft = Bool(iElement.@rightToLeft), .ActiveRow = Int(iElement.@activeRow, 1), .ActiveColumn = Int(iElement.@activeColumn, 1), .ShapeCount = Int(iElement.@shapeCount)}
        If Bool(iElement.@protectContents) OrElse Bool(iElement.@protectDrawing) Then lSheet.Protect(If(iElement.@password, ""), Bool(iElement.@protectDrawing), Bool(iElement.@protectContents))
        If iElement.@selection IsNot Nothing Then lSheet.SelectionAreas = iElement.@selection.Split(","c).Select(Function(a) Area.Parse(a).Value).ToList()
        lSheet.PageSetup.PrintArea = If(iElement.@printArea, "") : lSheet.PageSetup.PrintTitleRows = If(iElement.@printTitleRows, "") : lSheet.PageSetup.PrintTitleColumns = If(iElement.@printTitleColumns, "")
        For Each e In iElement.Elements("column")
            lSheet.ColumnWidths(CInt(e.@index)) = Num(e.@width, Worksheet.DefaultColumnWidth)
            If Bool(e.@hidden) Then lSheet.HiddenColumns.Add(CInt(e.@index))
        Next
        For Each e In iElement.Elements("row")
            lSheet.RowHeights(CInt(e.@index)) = Num(e.@height, Worksheet.DefaultRowHeight)
            If Bool(e.@hidden) Then lSheet.HiddenRows.Add(CInt(e.@index))
        Next
        For Each e In iElement.Elements("merge") : lSheet.Merges.Add(Area.Parse(e.Value).Value) : Next
        For Each e In iElement.Elements("cell")
            Dim c As Cell = lSheet.CellAt(CInt(e.@r), CInt(e.@c), True)
            c.Style = If(e.@style, "Normal") : c.NumberFormat = If(e.@format, "General") : c.IndentLevel = Int(e.@indent) : c.WrapText = Bool(e.@wrap) : c.Locked = Bool(e.@locked, True)
            If e.@value IsNot Nothing Then c.Value = FromText(If(e.@type, "s"), e.@value)
            c.Formula = e.@formula
            If e.@comment IsNot Nothing Then c.Comment = New Comment(e.@comment)
        Next
        For Each e In iElement.Elements("shape")
            Dim s As New Shape(lSheet, CType([Enum].Parse(GetType(ShapeKind), e.@kind), ShapeKind), e.@name) With {
                .Left = Num(e.@left, 0), .Top = Num(e.@top, 0), .Width = Num(e.@width, 0), .Height = Num(e.@height, 0), .Rotation = Num(e.@rotation, 0),
                .IsVisible = Bool(e.@visible, True), .OnAction = If(e.@onAction, ""), .Placement = Int(e.@placement, 2), .Text = If(e.@text, ""),
                .PictureFile = If(e.@picture = "", Nothing, e.@picture), .Flips = Int(e.@flips), .ControlValue = Int(e.@value, -4146), .LockAspectRatio = Int(e.@lockAspectRatio), .Locked = Bool(e.@locked, True)}
            s.ControlFormat.PrintObject = Bool(e.@print, True)
            s.ListItems.AddRange(e.Elements("item").Select(Function(i) i.Value))
            lSheet.ShapeList.Add(s)
        Next
        For Each e In iElement.Elements("script") : lSheet.ScriptList.Add(New Script(If(e.@id, "")) With {.ScriptText = e.Value}) : Next
        For Each e In iElement.Elements("hyperlink") : lSheet.HyperlinkList.Add({e.@cell, e.@address, If(e.@tip, "")}) : Next
        Return lSheet
    End Function
End Class
