''' <summary>The user's settings of the add-in, as they are stored (BExUserSettingsSerializer).</summary>
Public Structure UserSettings
    Public MaximumHistoryEntries As Integer
    ''' <summary>
    ''' UserSettings is a Structure, so assigning it copies the fields, but the copies share these
    ''' arrays by reference.
    ''' </summary>
    Public QueryDescription As QueryDescription()
    Public ToolBarDescription As ToolbarDescription()
    Public AllowMultipleThreadProcessing As Boolean
    Public CancelPopupDelay As Integer
    Public CollectStatisticInformation As Boolean
    Public DebugLevel As Integer
    Public DisplayMessagesAutomatically As Boolean
    Public DisplaySystemNameInLocalHistory As Boolean
    Public DoNotAllowTheming As Boolean
    Public LaunchLegacyVersion As Boolean
    Public LogOnWithGuiAttached As Boolean
    Public TraceActive As Boolean
    Public UseXLSFileFormat As Boolean
End Structure
