''' <summary>Where a toolbar of the add-in stands (stored with the user settings).</summary>
Public Structure ToolbarDescription
    Public ToolbarName As String
    Public Visibility As Boolean
    Public Position As Integer
    Public Left As Integer
    Public Top As Integer
    Public Rows As Integer
End Structure
