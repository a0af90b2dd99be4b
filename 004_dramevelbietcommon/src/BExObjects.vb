''' <summary>The kinds of backend objects the add-in opens, saves and shows; a name set equal to another is the same kind.</summary>
Public Class BExObjects

    Public Enum BExObjectType
        ANY
        BExOBJTYPE_NONE = ANY
        InfoProvider
        BExOBJTYPE_INFOPROV = InfoProvider
        BExOBJTYPE_INFOCUBE
        Query = 12 ' a jump to a query receiver opens it as 12 (BExExcelApplication.Jump)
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
        InfoObjectCatalog
        VariantDefinition
        Condition
        CompositeProvider = InfoProvider
        InfoSet = BExOBJTYPE_INFOCUBE
    End Enum

End Class
