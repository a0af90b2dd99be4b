Namespace FormulaParser

    ''' <summary>A local formula that cannot be read: an unknown character or a wrong order of tokens.</summary>
    Public Class ToolsStopException
        Inherits Exception

        Public Sub New(ByVal iMessage As String)
            MyBase.New(iMessage)
        End Sub
    End Class

End Namespace
