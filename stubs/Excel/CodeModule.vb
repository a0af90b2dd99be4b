''' <summary>
''' Excel stand-in: the text of a code module, line by line (1-based).
''' </summary>
Public Class CodeModule
    Friend ReadOnly LineList As New List(Of String)

    Public ReadOnly Property CountOfLines As Integer
        Get
            Return LineList.Count
        End Get
    End Property

    Public ReadOnly Property Lines(ByVal StartLine As Integer, ByVal Count As Integer) As String
        Get
            Return String.Join(vbCrLf, LineList.Skip(StartLine - 1).Take(Count))
        End Get
    End Property

    Public Sub AddFromString(ByVal [String] As String)
        LineList.AddRange([String].Replace(vbCrLf, vbLf).TrimEnd(ChrW(10)).Split(ChrW(10)))
    End Sub

    Public Sub ReplaceLine(ByVal Line As Integer, ByVal [String] As String)
        LineList(Line - 1) = [String]
    End Sub

    ''' <summary>
    ''' Runs the Sub iName of the module, when it has one, as far as the stand-in runs a workbook's
    ''' own macros: Dim lines, "Set x = Application.Run(...)" and "Call x.Member(...)" with text in
    ''' quotes, Parent.Name (the workbook's name) or ThisWorkbook as arguments. Any other statement
    ''' raises Excel's error: the stand-in runs no other VBA.
    ''' </summary>
    Friend Function Run(ByVal iName As String, ByVal iWorkbook As Workbook) As Boolean
        Dim lStart As Integer = LineList.FindIndex(Function(l) Regex.IsMatch(l, "^\s*(Public\s+)?Sub\s+" & Regex.Escape(iName) & "\s*\(", RegexOptions.IgnoreCase))
        If lStart < 0 Then Return False
        Dim lObjects As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"Application", iWorkbook.Application}}
        For Each lLine In LineList.Skip(lStart + 1).Select(Function(l) l.Trim()).TakeWhile(Function(l) Not l.StartsWith("End Sub", StringComparison.OrdinalIgnoreCase))
            If lLine = "" OrElse lLine.StartsWith("Dim ", StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim m As Match = Regex.Match(lLine, "^(?:Set\s+(\w+)\s*=|Call)\s*(\w+)\.(\w+)\((.*)\)$", RegexOptions.IgnoreCase)
            If Not m.Success OrElse Not lObjects.ContainsKey(m.Groups(2).Value) Then Throw ExcelError.Com("The stand-in runs no such macro statement: " & lLine)
            Dim lArgs() As Object = Calculator.SplitArguments(m.Groups(4).Value).Select(Function(a) If(a.StartsWith(""""), a.Trim(""""c), If(String.Equals(a, "Parent.Name", StringComparison.OrdinalIgnoreCase), CObj(iWorkbook.Name), iWorkbook))).ToArray()
            Dim lResult As Object = CompilerServices.NewLateBinding.LateGet(lObjects(m.Groups(2).Value), Nothing, m.Groups(3).Value, lArgs, Nothing, Nothing, Nothing)
            If m.Groups(1).Success Then lObjects(m.Groups(1).Value) = lResult
        Next
        Return True
    End Function

    ''' <summary>
    ''' Whether the text occurs from StartLine/StartColumn to EndLine/EndColumn (-1: to the
    ''' end); on success the four positions are moved onto the match.
    ''' </summary>
    Public Function Find(ByVal Target As String, ByRef StartLine As Integer, ByRef StartColumn As Integer, ByRef EndLine As Integer, ByRef EndColumn As Integer, Optional ByVal WholeWord As Boolean = False, Optional ByVal MatchCase As Boolean = False, Optional ByVal PatternSearch As Boolean = False) As Boolean
        Dim lLast As Integer = If(EndLine < 0, LineList.Count, Math.Min(EndLine, LineList.Count))
        For i As Integer = Math.Max(StartLine, 1) To lLast
            Dim lFrom As Integer = If(i = StartLine, Math.Max(StartColumn, 1) - 1, 0)
            Dim lLine As String = LineList(i - 1)
            If i = EndLine AndAlso EndColumn >= 0 Then lLine = lLine.Substring(0, Math.Min(lLine.Length, EndColumn))
            Dim p As Integer = If(lFrom > lLine.Length, -1, lLine.IndexOf(Target, lFrom, If(MatchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)))
            If p >= 0 Then
                StartLine = i : EndLine = i : StartColumn = p + 1 : EndColumn = p + 1 + Target.Length
                Return True
            End If
        Next
        Return False
    End Function
End Class
