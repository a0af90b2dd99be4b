''' <summary>
''' What the command wizard's parameter controls share: the item whose commands are edited, and
''' the notice that one control's selection changed (others depend on it by ParentName).
''' </summary>
<CLSCompliant(False)>
Public NotInheritable Class BExCWContext

    Private Sub New()
    End Sub

    Public Shared Property Item() As BExExcelItem

    Public Shared Event SelectionChanged(ByVal iSender As BExCWBaseParamSelection)

    Public Shared Sub RaiseSelectionChanged(ByVal iSender As BExCWBaseParamSelection)
        RaiseEvent SelectionChanged(iSender)
    End Sub

End Class
