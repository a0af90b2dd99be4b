''' <summary>
''' A window that lists messages; created through IBExUiFactory.CreateMessagePopup.
''' </summary>
Public Interface IBExMessagePopup

    ReadOnly Property Visible() As Boolean

    Property DisplayAutomatically() As Boolean

    Sub ShowDialog()

    Sub Close()

End Interface
