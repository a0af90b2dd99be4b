''' <summary>
''' Excel stand-in: the shapes of a sheet.
''' </summary>
Public Class Shapes
    Inherits ExcelCollection(Of Shape)

    Private ReadOnly pSheet As Worksheet

    Friend Sub New(ByVal iSheet As Worksheet)
        MyBase.New(iSheet.ShapeList)
        pSheet = iSheet
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As Shape) As String
        Return iItem.Name
    End Function

    ''' <summary>Excel raises E_INVALIDARG for a shape it does not hold, which .NET raises as ArgumentException.</summary>
    Protected Overrides Function NotFound(ByVal iIndex As Object) As Exception
        Return New ArgumentException("The item with the specified name wasn't found: " & CStr(iIndex))
    End Function

    ''' <summary>A picture from a file (which must exist); Width and Height -1 keep the picture's own size.</summary>
    Public Function AddPicture(ByVal Filename As String, ByVal LinkToFile As Object, ByVal SaveWithDocument As Object, ByVal Left As Double, ByVal Top As Double, ByVal Width As Double, ByVal Height As Double) As Shape
        If Not IO.File.Exists(Filename) Then Throw ExcelError.Com("Unable to insert the picture " & Filename)
        If Width < 0 OrElse Height < 0 Then
            Using lImage As System.Drawing.Image = System.Drawing.Image.FromFile(Filename)
                Width = lImage.Width * 0.75 : Height = lImage.Height * 0.75
            End Using
        End If
        Dim lShape As Shape = AddTo(pSheet, ShapeKind.Picture, Left, Top, Width, Height)
        lShape.PictureFile = Filename
        Return lShape
    End Function

    ''' <summary>An AutoShape (Type: its form, such as 1 for a rectangle).</summary>
    Public Function AddShape(ByVal Type As Integer, ByVal Left As Double, ByVal Top As Double, ByVal Width As Double, ByVal Height As Double) As Shape
        Return AddTo(pSheet, ShapeKind.AutoShape, Left, Top, Width, Height)
    End Function

    ''' <summary>Puts a new shape on the sheet under the kind's name and the sheet's next number ("Picture 3").</summary>
    Friend Shared Function AddTo(ByVal iSheet As Worksheet, ByVal iKind As ShapeKind, ByVal iLeft As Double, ByVal iTop As Double, ByVal iWidth As Double, ByVal iHeight As Double) As Shape
        iSheet.CheckDrawingWritable()
        iSheet.ShapeCount += 1
        Dim lName As String = {"Picture", "Rectangle", "TextBox", "Button", "Drop Down", "Check Box", "Option Button", "Group Box"}(iKind) & " " & iSheet.ShapeCount
        Dim lShape As New Shape(iSheet, iKind, lName) With {.Left = iLeft, .Top = iTop, .Width = iWidth, .Height = iHeight}
        If iKind >= ShapeKind.Button AndAlso iKind <> ShapeKind.DropDown Then lShape.Text = lName
        iSheet.ShapeList.Add(lShape)
        iSheet.Parent.Saved = False
        Return lShape
    End Function
End Class
