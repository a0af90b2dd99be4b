''' <summary>
''' Excel stand-in: the drawing object of a shape, mostly a Forms control (button, drop-down,
''' check box, option button, group box), with the control's caption, list and value. Value is
''' the chosen list entry of a drop-down, 1 (on) or -4146 (off) for check and option buttons.
''' </summary>
Public Class DrawingObject
    Private ReadOnly pShape As Shape

    Friend Sub New(ByVal iShape As Shape)
        pShape = iShape
    End Sub

    Friend ReadOnly Property Shape As Shape
        Get
            Return pShape
        End Get
    End Property

    Public Property Name As String
        Get
            Return pShape.Name
        End Get
        Set(ByVal value As String)
            pShape.Name = value
        End Set
    End Property

    Public Property Left As Double
        Get
            Return pShape.Left
        End Get
        Set(ByVal value As Double)
            pShape.Left = value
        End Set
    End Property

    Public Property Top As Double
        Get
            Return pShape.Top
        End Get
        Set(ByVal value As Double)
            pShape.Top = value
        End Set
    End Property

    Public Property Width As Double
        Get
            Return pShape.Width
        End Get
        Set(ByVal value As Double)
            pShape.Width = value
        End Set
    End Property

    Public Property Height As Double
        Get
            Return pShape.Height
        End Get
        Set(ByVal value As Double)
            pShape.Height = value
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return pShape.IsVisible
        End Get
        Set(ByVal value As Boolean)
            pShape.IsVisible = value
        End Set
    End Property

    Public Property OnAction As String
        Get
            Return pShape.OnAction
        End Get
        Set(ByVal value As String)
            pShape.OnAction = value
        End Set
    End Property

    Public Property Placement As Integer
        Get
            Return pShape.Placement
        End Get
        Set(ByVal value As Integer)
            pShape.Placement = value
        End Set
    End Property

    Public Property Caption As String
        Get
            Return pShape.Text
        End Get
        Set(ByVal value As String)
            pShape.Text = value
        End Set
    End Property

    Public Property Text As String
        Get
            Return pShape.Text
        End Get
        Set(ByVal value As String)
            pShape.Text = value
        End Set
    End Property

    Public ReadOnly Property Font As Font
        Get
            Return pShape.Font
        End Get
    End Property

    Public ReadOnly Property ShapeRange As ShapeRange
        Get
            Return New ShapeRange(pShape)
        End Get
    End Property

    Public Sub Delete()
        pShape.Delete()
    End Sub

#Region "List of a drop-down"
    Public ReadOnly Property List(ByVal Index As Integer) As String
        Get
            Return pShape.ListItems(Index - 1)
        End Get
    End Property

    Public ReadOnly Property ListCount As Integer
        Get
            Return pShape.ListItems.Count
        End Get
    End Property

    ''' <summary>The chosen entry, 1-based; 0 when none is.</summary>
    Public Property ListIndex As Integer
        Get
            Return If(pShape.ControlValue > 0 AndAlso pShape.ControlValue <= pShape.ListItems.Count, pShape.ControlValue, 0)
        End Get
        Set(ByVal value As Integer)
            pShape.ControlValue = value
        End Set
    End Property

    ''' <summary>Adds an entry at the end, or before the 1-based Index.</summary>
    Public Sub AddItem(ByVal Text As String, Optional ByVal Index As Object = Nothing)
        If Index Is Nothing Then
            pShape.ListItems.Add(Text)
        Else
            pShape.ListItems.Insert(Math.Min(Math.Max(CInt(Index) - 1, 0), pShape.ListItems.Count), Text)
        End If
    End Sub

    Public Sub RemoveAllItems()
        pShape.ListItems.Clear()
        pShape.ControlValue = 0
    End Sub
#End Region

    ''' <summary>
    ''' The list entry of a drop-down, or the state of a check or option button. Turning an
    ''' option button on turns off the others of its group box (or of the sheet, outside any).
    ''' </summary>
    Public Property Value As Integer
        Get
            If pShape.Kind = ShapeKind.DropDown Then Return ListIndex
            Return pShape.ControlValue
        End Get
        Set(ByVal value As Integer)
            If value = -1 OrElse value = 0 Then value = If(value = -1, 1, -4146) ' True / False, which Excel takes as xlOn / xlOff
            pShape.ControlValue = value
            If pShape.Kind = ShapeKind.OptionButton AndAlso value = 1 Then
                Dim lGroup As Shape = GroupOf(pShape)
                For Each lOther In pShape.Parent.ShapeList.Where(Function(s) s IsNot pShape AndAlso s.Kind = ShapeKind.OptionButton AndAlso GroupOf(s) Is lGroup)
                    lOther.ControlValue = -4146
                Next
            End If
        End Set
    End Property

    Private Shared Function GroupOf(ByVal iShape As Shape) As Shape
        Return iShape.Parent.ShapeList.FirstOrDefault(Function(g) g.Kind = ShapeKind.GroupBox AndAlso iShape.Left >= g.Left AndAlso iShape.Top >= g.Top AndAlso iShape.Left + iShape.Width <= g.Left + g.Width AndAlso iShape.Top + iShape.Height <= g.Top + g.Height)
    End Function
End Class
