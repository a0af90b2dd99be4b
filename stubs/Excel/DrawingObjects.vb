''' <summary>
''' Excel stand-in: the Forms controls of one kind on a sheet (Worksheet.Buttons, DropDowns,
''' CheckBoxes, OptionButtons, GroupBoxes).
''' </summary>
Public Class DrawingObjects
    Inherits ExcelCollection(Of DrawingObject)

    Private ReadOnly pSheet As Worksheet
    Private ReadOnly pKind As ShapeKind

    Friend Sub New(ByVal iSheet As Worksheet, ByVal iKind As ShapeKind)
        pSheet = iSheet
        pKind = iKind
        Items.AddRange(iSheet.ShapeList.Where(Function(s) s.Kind = iKind).Select(Function(s) s.DrawingObject))
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As DrawingObject) As String
        Return iItem.Name
    End Function

    Public Function Add(ByVal Left As Double, ByVal Top As Double, ByVal Width As Double, ByVal Height As Double) As DrawingObject
        Dim lShape As Shape = Shapes.AddTo(pSheet, pKind, Left, Top, Width, Height)
        Items.Add(lShape.DrawingObject)
        Return lShape.DrawingObject
    End Function
End Class
