Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>The characteristic a selector selects values of, and what the selection may hold.</summary>
    Public Interface ISelAttribute
        Property AllowExcludeOption As Boolean
        ReadOnly Property AllowValueHelp As Boolean
        Property AllowVariables As Boolean
        Property HierMultiplicity As SELTMultiplicity
        Property IsHierarchyActive As Boolean
        ''' <summary>False: the values are read (again) when the selector next shows them.</summary>
        Property MetaDataLoaded As Boolean
        Property RangeMultiplicity As SELTMultiplicity
        Property ReadMode As SELTReadMode
        Property SessionHandle As String
        Property ValueMultiplicity As SELTMultiplicity
    End Interface

End Namespace
