Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>What the selector is for: a selection for reporting (filter) or the choice of values.</summary>
    Public Enum SELTSelectorType
        SELSelectionReportingDefault
        ValueSelection
    End Enum

End Namespace
