Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>How many entries of a kind (single values, ranges, hierarchy nodes) a selection may hold: one (SELRestrictedSingle: one, and no ranges at all), or any number.</summary>
    Public Enum SELTMultiplicity
        SELRestrictedSingle
        [Single]
        Multiple
    End Enum

End Namespace
