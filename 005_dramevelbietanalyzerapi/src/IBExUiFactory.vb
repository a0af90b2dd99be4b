''' <summary>
''' The user interface the engine needs from its host; the add-in implements it (BExUiFactory) and
''' hands it in through BExApiSession.UiFactory.
''' </summary>
Public Interface IBExUiFactory

    Function CreateMessagePopup(ByVal iMessages As BExMessages) As IBExMessagePopup

End Interface
