<CLSCompliant(False)> Public Class BExUiFactory
    Implements api.IBExUiFactory

    ' BExUiFactory implements IBExUiFactory and supplies the analyzer with UI implementations.

    Public Overloads Function CreateMessagePopup(ByVal iMessages As api.BExMessages) As api.IBExMessagePopup Implements api.IBExUiFactory.CreateMessagePopup

        ' Every call creates a new popup for the given messages, and no instance is reused.
        Return New BExMessagePopup(iMessages)

    End Function

End Class
