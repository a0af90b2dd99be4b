Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>A selected value in internal format.</summary>
    Public Interface ISelSelectedValue
        ReadOnly Property ValueLowInt As String
    End Interface

End Namespace
