''' <summary>
''' Excel stand-in: the code modules of a macro project. A missing name raises
''' IndexOutOfRangeException, as the add-in expects.
''' </summary>
Public Class VBComponents
    Inherits ExcelCollection(Of VBComponent)

    Friend Sub New(ByVal iProject As VBProject)
        MyBase.New(iProject.Modules)
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As VBComponent) As String
        Return iItem.Name
    End Function

    Protected Overrides Function NotFound(ByVal iIndex As Object) As Exception
        Return New IndexOutOfRangeException("Subscript out of range: " & CStr(iIndex))
    End Function

    ''' <summary>A new module (Type 1: standard module) named Module1, Module2, ...</summary>
    Public Function Add(ByVal ComponentType As Integer) As VBComponent
        Dim lModule As New VBComponent(ComponentType) With {.Name = FreeName("Module")}
        Items.Add(lModule)
        Return lModule
    End Function

    Public Sub Remove(ByVal VBComponent As VBComponent)
        If VBComponent.Type = 100 Then Throw ExcelError.Com("A document module cannot be removed")
        Items.Remove(VBComponent)
    End Sub
End Class
