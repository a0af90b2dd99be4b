''' <summary>
''' Excel stand-in: the libraries a macro project refers to, by name (the file's name without
''' its extension). A missing name raises Excel's error.
''' </summary>
Public Class References
    Inherits ExcelCollection(Of String)

    Friend Sub New(ByVal iProject As VBProject)
        MyBase.New(iProject.ReferenceList)
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As String) As String
        Return IO.Path.GetFileNameWithoutExtension(iItem)
    End Function

    ''' <summary>Adds a reference to a library file, which must exist and not be referred to yet.</summary>
    Public Function AddFromFile(ByVal FileName As String) As String
        If Not IO.File.Exists(FileName) Then Throw ExcelError.Com("Error loading library " & FileName)
        If Find(KeyOf(FileName)) IsNot Nothing Then Throw ExcelError.Com("Name conflicts with an existing library: " & FileName)
        Items.Add(FileName)
        Return FileName
    End Function

    ''' <summary>Removes a reference given by name or as returned by Item.</summary>
    Public Sub Remove(ByVal Reference As Object)
        Items.Remove(Item(KeyOf(CStr(Reference))))
    End Sub
End Class
