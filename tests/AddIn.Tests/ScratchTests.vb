Public Class ScratchTests
    <Fact>
    Public Sub Twice()
        Dim lText As String = ""
        For i = 1 To 2
            Dim xl = Excel.Program.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BExAnalyzer.xla.dll"))
            lText &= "RUN " & i & ": " & String.Join(" | ", xl.CommandBars.Cast(Of Excel.CommandBar).Select(Function(b) b.Name & "(" & b.Controls.Count & ")")) & vbLf
            lText &= Excel.Program.Perform("menu BEx Analyzer/xyz")
            lText &= Excel.Program.Perform("quit")
        Next
        IO.File.WriteAllText("/tmp/scratch.txt", lText)
    End Sub
End Class
