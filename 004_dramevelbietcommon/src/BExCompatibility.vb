''' <summary>State kept for backends of the older release line.</summary>
Public Class BExCompatibility

    ''' <summary>The operator table exchanged with the older control-texts call (typed loosely: its row type is the RFC proxy's).</summary>
    Public Shared OperatorTable As Object

End Class
