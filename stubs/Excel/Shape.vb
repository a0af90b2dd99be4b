''' <summary>
''' Excel stand-in: a shape on a sheet: a picture, an AutoShape, a text box or a Forms control
''' (whose control members its DrawingObject carries). It has no Address, as in Excel.
''' </summary>
Public Class Shape
    Private ReadOnly pSheet As Worksheet
    Private pName As String
    Private pDrawingObject As DrawingObject
    Friend ReadOnly Kind As ShapeKind
    Friend Text As String = ""
    Friend PictureFile As String
    Friend IsVisible As Boolean = True
    Friend Flips As Integer
    Friend ControlValue As Integer = -4146
    Friend ListItems As New List(Of String)

    Friend Sub New(ByVal iSheet As Worksheet, ByVal iKind As ShapeKind, ByVal iName As String)
        pSheet = iSheet
        Kind = iKind
        pName = iName
    End Sub

    Public ReadOnly Property Parent As Worksheet
        Get
            Return pSheet
        End Get
    End Property

    Public Property Name As String
        Get
            Return pName
        End Get
        Set(ByVal value As String)
            If pSheet IsNot Nothing AndAlso pSheet.ShapeList.Any(Function(s) s IsNot Me AndAlso String.Equals(s.Name, value, StringComparison.OrdinalIgnoreCase)) Then
                Throw ExcelError.Com("A shape named " & value & " already exists")
            End If
            pName = value
        End Set
    End Property

    Public Property Left As Double
    Public Property Top As Double
    Public Property Width As Double
    Public Property Height As Double
    Public Property Rotation As Double
    Public Property OnAction As String = ""
    Public Property LockAspectRatio As Integer
    Public Property Locked As Boolean = True
    ''' <summary>1 move and size with cells, 2 move with cells, 3 free floating.</summary>
    Public Property Placement As Integer = 2
    Public ReadOnly Property ControlFormat As New ControlFormat()
    Public ReadOnly Property TextFrame As New TextFrame()
    Friend ReadOnly Property Font As New Font()

    ''' <summary>msoTrue (-1) or msoFalse (0).</summary>
    Public Property Visible As Object
        Get
            Return If(IsVisible, -1, 0)
        End Get
        Set(ByVal value As Object)
            IsVisible = CInt(value) <> 0
        End Set
    End Property

    Public ReadOnly Property TextFrame2 As TextFrame2
        Get
            Return New TextFrame2(Me)
        End Get
    End Property

    Public ReadOnly Property DrawingObject As DrawingObject
        Get
            If pDrawingObject Is Nothing Then pDrawingObject = New DrawingObject(Me)
            Return pDrawingObject
        End Get
    End Property

    Public ReadOnly Property TopLeftCell As Range
        Get
            Return pSheet.CellAtPoint(Left, Top)
        End Get
    End Property

    Public ReadOnly Property BottomRightCell As Range
        Get
            Return pSheet.CellAtPoint(Left + Width, Top + Height)
        End Get
    End Property

    Public Sub Delete()
        pSheet.CheckDrawingWritable()
        pSheet.ShapeList.Remove(Me)
        If pSheet.SelectedShape Is Me Then pSheet.SelectedShape = Nothing
        pSheet.Parent.Saved = False
    End Sub

    ''' <summary>Selects the shape on the active sheet; Application.Selection is then its drawing object.</summary>
    Public Sub [Select](Optional ByVal Replace As Object = Nothing)
        If pSheet.Application.ActiveSheet IsNot pSheet Then Throw ExcelError.Com("Select method of Shape class failed")
        pSheet.SelectedShape = Me
    End Sub

    ''' <summary>0 brings the shape to the front, 1 sends it to the back.</summary>
    Public Sub ZOrder(ByVal ZOrderCmd As Integer)
        pSheet.ShapeList.Remove(Me)
        If ZOrderCmd = 1 Then pSheet.ShapeList.Insert(0, Me) Else pSheet.ShapeList.Add(Me)
    End Sub

    ''' <summary>Mirrors the shape: 0 horizontally, 1 vertically (twice undoes it).</summary>
    Public Sub Flip(ByVal FlipCmd As Integer)
        Flips = Flips Xor (1 << FlipCmd)
    End Sub

    Friend Function CopyTo(ByVal iSheet As Worksheet) As Shape
        Dim lShape As New Shape(iSheet, Kind, pName) With {.Left = Left, .Top = Top, .Width = Width, .Height = Height, .Rotation = Rotation,
            .OnAction = OnAction, .Placement = Placement, .Text = Text, .PictureFile = PictureFile, .IsVisible = IsVisible, .Flips = Flips,
            .ControlValue = ControlValue, .LockAspectRatio = LockAspectRatio, .Locked = Locked}
        lShape.ListItems.AddRange(ListItems)
        Return lShape
    End Function
End Class
