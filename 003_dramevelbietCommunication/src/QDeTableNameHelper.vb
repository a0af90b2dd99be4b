''' <summary>Names under which the query definition tables are kept.</summary>
Public Enum QDeTableNameHelper
    WhereUsed
End Enum
