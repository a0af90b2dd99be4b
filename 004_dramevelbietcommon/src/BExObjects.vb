''' <summary>The kinds of backend objects the add-in opens, saves and shows; a name set equal to another is the same kind.</summary>
Public Class BExObjects

    Public Enum BExObjectType
        ANY
        BExOBJTYPE_NONE = ANY
        InfoProvider
        BExOBJTYPE_INFOPROV = InfoProvider
        BExOBJTYPE_INFOCUBE
        Query
        BExOBJTYPE_QUERY = Query
        QueryView
        BExOBJTYPE_QVIEW = QueryView
        View = QueryView
        WorkBook
        eWorkbook = WorkBook
        BRS_WORKBOOK = WorkBook
        Analyzer
        Dataprovider
        CubeView
        AnalysisDefinition
        CompositeProvider
        InfoSet
        InfoObjectCatalog
        VariantDefinition
        Condition
    End Enum

End Class
