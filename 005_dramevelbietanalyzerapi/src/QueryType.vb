''' <summary>What an entry of the local history opens.</summary>
Public Enum QueryType
    Query = 0
    Workbook = 1
    Provider = 2
    ad_hoc_query = Provider
    View = 3
    VariableScreen = 4
    WorkbookTemplate = 5
End Enum
