''' <summary>
''' Excel stand-in: the stand-in computes no worksheet formulas but one kind: a call of a
''' function of a macro workbook, =Name(arg, ...) with text in quotes, numbers, TRUE/FALSE or
''' cell references as arguments. The function runs with the cell as Application.Caller and
''' its result becomes the cell's value (#NAME? when there is no such function, #VALUE! when it
''' fails). Other formulas keep no value. A formula is computed when it is entered; while
''' calculation is manual, recalculation waits.
''' </summary>
Friend NotInheritable Class Calculator

    Friend Shared Sub Calculate(ByVal iSheet As Worksheet, ByVal iKey As Long, ByVal iCell As Cell)
        Dim lApplication As Application = iSheet.Application
        iCell.Value = Nothing
        Dim m As Match = Regex.Match(iCell.Formula, "^=\s*([A-Za-z_][\w.]*)\s*\((.*)\)\s*$", RegexOptions.Singleline)
        If Not m.Success Then Return
        Dim lArgs As New List(Of Object)
        For Each lText In SplitArguments(m.Groups(2).Value)
            Dim d As Double
            If lText.StartsWith("""") Then
                lArgs.Add(lText.Substring(1, lText.Length - 2).Replace("""""", """"))
            ElseIf String.Equals(lText, "TRUE", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(lText, "FALSE", StringComparison.OrdinalIgnoreCase) Then
                lArgs.Add(String.Equals(lText, "TRUE", StringComparison.OrdinalIgnoreCase))
            ElseIf Double.TryParse(lText, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then
                lArgs.Add(d)
            Else
                Try
                    lArgs.Add(iSheet.Range(lText))
                Catch ex As COMException
                    iCell.Value = "#NAME?"
                    Return
                End Try
            End If
        Next
        Dim lCaller As New Range(iSheet, New Area(Worksheet.RowOf(iKey), Worksheet.ColumnOf(iKey), Worksheet.RowOf(iKey), Worksheet.ColumnOf(iKey)))
        Try
            iCell.Value = lApplication.RunMacro(m.Groups(1).Value, lArgs.ToArray(), lCaller)
        Catch ex As COMException When ex.ErrorCode = ExcelError.AppDefined
            iCell.Value = "#NAME?"
        Catch ex As Exception
            iCell.Value = "#VALUE!"
        End Try
    End Sub

    ''' <summary>The arguments of a call, split at commas or semicolons outside quotes.</summary>
    Friend Shared Function SplitArguments(ByVal iText As String) As List(Of String)
        Dim lArgs As New List(Of String)
        If iText.Trim() = "" Then Return lArgs
        Dim lStart As Integer = 0, lQuoted As Boolean = False
        For i As Integer = 0 To iText.Length
            If i = iText.Length OrElse (Not lQuoted AndAlso (iText(i) = ","c OrElse iText(i) = ";"c)) Then
                lArgs.Add(iText.Substring(lStart, i - lStart).Trim())
                lStart = i + 1
            ElseIf iText(i) = """"c Then
                lQuoted = Not lQuoted
            End If
        Next
        Return lArgs
    End Function
End Class
