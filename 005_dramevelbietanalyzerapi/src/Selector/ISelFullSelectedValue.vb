Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>
    ''' An entry of a selection as a select-option line: sign (I, E), operator (EQ, BT, NE, GT, GE, LT, LE, CP),
    ''' low and high value in external format; for a hierarchy node the high value is the node's InfoObject.
    ''' </summary>
    Public Interface ISelFullSelectedValue
        ReadOnly Property InfoObjectName As String
        ReadOnly Property ValueHighExt As Object
        ReadOnly Property ValueLowExt As Object
        ''' <summary>The low value as typed, without conversion.</summary>
        ReadOnly Property ValueLowExtNC As String
        ReadOnly Property ValueOperator As Object
        ReadOnly Property ValueSign As Object
    End Interface

End Namespace
