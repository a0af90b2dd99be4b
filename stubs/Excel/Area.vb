''' <summary>
''' Excel stand-in: one rectangle of cells (1-based rows and columns), the unit of a Range and
''' its A1 text.
''' </summary>
Friend Structure Area
    Friend R1 As Integer
    Friend C1 As Integer
    Friend R2 As Integer
    Friend C2 As Integer

    Friend Const MaxRow As Integer = 1048576
    Friend Const MaxColumn As Integer = 16384

    Friend Sub New(ByVal iR1 As Integer, ByVal iC1 As Integer, ByVal iR2 As Integer, ByVal iC2 As Integer)
        R1 = Math.Min(iR1, iR2) : R2 = Math.Max(iR1, iR2)
        C1 = Math.Min(iC1, iC2) : C2 = Math.Max(iC1, iC2)
    End Sub

    Friend ReadOnly Property Rows As Integer
        Get
            Return R2 - R1 + 1
        End Get
    End Property

    Friend ReadOnly Property Columns As Integer
        Get
            Return C2 - C1 + 1
        End Get
    End Property

    Friend Function Contains(ByVal iRow As Integer, ByVal iColumn As Integer) As Boolean
        Return iRow >= R1 AndAlso iRow <= R2 AndAlso iColumn >= C1 AndAlso iColumn <= C2
    End Function

    Friend Function Contains(ByVal iArea As Area) As Boolean
        Return Contains(iArea.R1, iArea.C1) AndAlso Contains(iArea.R2, iArea.C2)
    End Function

    ''' <summary>The common part of two areas, or Nothing when they do not meet.</summary>
    Friend Function Intersect(ByVal iArea As Area) As Area?
        Dim lR1 As Integer = Math.Max(R1, iArea.R1), lR2 As Integer = Math.Min(R2, iArea.R2)
        Dim lC1 As Integer = Math.Max(C1, iArea.C1), lC2 As Integer = Math.Min(C2, iArea.C2)
        If lR1 > lR2 OrElse lC1 > lC2 Then Return Nothing
        Return New Area(lR1, lC1, lR2, lC2)
    End Function

    Friend Shared Function ColumnName(ByVal iColumn As Integer) As String
        Dim lName As String = ""
        Do While iColumn > 0
            lName = ChrW(AscW("A"c) + (iColumn - 1) Mod 26) & lName
            iColumn = (iColumn - 1) \ 26
        Loop
        Return lName
    End Function

    ''' <summary>A1 text: $A$1, $A$1:$B$2, $A:$A for whole columns, $1:$1 for whole rows.</summary>
    Friend Function ToA1(Optional ByVal iRowAbsolute As Boolean = True, Optional ByVal iColumnAbsolute As Boolean = True) As String
        Dim r As String = If(iRowAbsolute, "$", ""), c As String = If(iColumnAbsolute, "$", "")
        ' A range that covers every row and every column comes out as $A:$XFD here, because the
        ' whole-column test runs before the whole-row test, while Excel gives the whole sheet's
        ' address as $1:$1048576.
        If R1 = 1 AndAlso R2 = MaxRow Then Return c & ColumnName(C1) & ":" & c & ColumnName(C2)
        If C1 = 1 AndAlso C2 = MaxColumn Then Return r & R1 & ":" & r & R2
        Dim lText As String = c & ColumnName(C1) & r & R1
        If R1 <> R2 OrElse C1 <> C2 Then lText &= ":" & c & ColumnName(C2) & r & R2
        Return lText
    End Function

    ''' <summary>Reads one A1 area such as B2, $B$2:C5, B:D or 3:7; Nothing when the text is none.</summary>
    Friend Shared Function Parse(ByVal iText As String) As Area?
        Dim lParts() As String = iText.Replace("$", "").Trim().Split(":"c)
        If lParts.Length > 2 Then Return Nothing
        Dim lFirst = ParseCell(lParts(0)), lLast = ParseCell(lParts(lParts.Length - 1))
        If lFirst Is Nothing OrElse lLast Is Nothing Then Return Nothing
        Dim a As Integer() = lFirst, b As Integer() = lLast
        If (a(0) = 0) <> (b(0) = 0) OrElse (a(1) = 0) <> (b(1) = 0) Then Return Nothing
        If a(0) = 0 AndAlso lParts.Length = 1 Then Return Nothing
        If a(1) = 0 AndAlso lParts.Length = 1 Then Return Nothing
        If a(0) = 0 Then Return New Area(1, a(1), MaxRow, b(1))
        If a(1) = 0 Then Return New Area(a(0), 1, b(0), MaxColumn)
        Return New Area(a(0), a(1), b(0), b(1))
    End Function

    ''' <summary>{row, column} of a cell reference; 0 stands for a part left out (B or 3).</summary>
    Private Shared Function ParseCell(ByVal iText As String) As Integer()
        Dim i As Integer = 0
        Dim lColumn As Integer = 0, lRow As Integer = 0
        iText = iText.ToUpperInvariant()
        Do While i < iText.Length AndAlso Char.IsLetter(iText(i))
            lColumn = lColumn * 26 + (AscW(iText(i)) - AscW("A"c) + 1)
            i += 1
        Loop
        If i = iText.Length AndAlso i = 0 Then Return Nothing
        If i < iText.Length AndAlso Not Integer.TryParse(iText.Substring(i), lRow) Then Return Nothing
        If i > 3 OrElse lColumn > MaxColumn OrElse lRow > MaxRow OrElse lRow < 0 Then Return Nothing
        If i < iText.Length AndAlso lRow = 0 Then Return Nothing
        Return New Integer() {lRow, lColumn}
    End Function
End Structure
