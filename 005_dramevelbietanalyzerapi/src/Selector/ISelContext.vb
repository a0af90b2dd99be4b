Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>What a selector is opened for: the selection object and how values are shown.</summary>
    Public Interface ISelContext
        Property DisplayFormat As SELTPresentation
        ReadOnly Property SelectionObject As ISelAttribute
        Property SelectorType As SELTSelectorType
    End Interface

End Namespace
