''' <summary>
''' Excel stand-in: what a Range counts, indexes and walks: its cells, its rows or its columns.
''' </summary>
Friend Enum RangeMode
    Cells
    Rows
    Columns
End Enum
