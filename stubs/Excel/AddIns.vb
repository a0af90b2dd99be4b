''' <summary>
''' Excel stand-in: the add-ins Excel knows of; the macro workbooks loaded at start are
''' installed ones.
''' </summary>
Public Class AddIns
    Inherits ExcelCollection(Of AddIn)

    Protected Overrides Function KeyOf(ByVal iItem As AddIn) As String
        Return iItem.Name
    End Function

    ''' <summary>Makes a file known as an add-in (not yet installed).</summary>
    Public Function Add(ByVal Filename As String, Optional ByVal CopyFile As Object = Nothing) As AddIn
        Dim lAddIn As AddIn = Find(IO.Path.GetFileName(Filename))
        If lAddIn Is Nothing Then
            lAddIn = New AddIn(IO.Path.GetFileName(Filename), Filename, False)
            Items.Add(lAddIn)
        End If
        Return lAddIn
    End Function
End Class
