''' <summary>An entry of the local history of opened objects (stored with the user settings).</summary>
Public Structure QueryDescription
    Public QueryType As QueryType
    Public Text As String
    Public SystemID As String
    Public CompId As String
    Public GenUniId As String
    Public InfoCube As String
    Public ViewName As String
    Public WorkbookId As String
End Structure
