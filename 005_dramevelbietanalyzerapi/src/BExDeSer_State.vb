''' <summary>The state of a request when its design was stored: its input mode (BExState.BExInputMode).</summary>
Public Structure BExDeSer_State
    Public INPUT As Integer
End Structure
