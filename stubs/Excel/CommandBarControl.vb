''' <summary>
''' Excel stand-in: a button (Type 1) or popup (Type 10) on a command bar. Clicking it runs its
''' OnAction macro, with Application.Caller giving {its position, the bar's name}; a popup runs
''' its OnAction when it opens.
''' </summary>
Public Class CommandBarControl
    Private ReadOnly pBar As CommandBar
    Friend ReadOnly SubBar As CommandBar

    Friend Sub New(ByVal iBar As CommandBar, ByVal iType As Integer)
        pBar = iBar
        Type = iType
        If iType = 10 Then SubBar = New CommandBar(iBar.Bars, "", 5) With {.Owner = Me}
    End Sub

    Public ReadOnly Property Type As Integer
    Public Property Caption As String = ""
    Public Property Tag As String = ""
    Public Property OnAction As String = ""
    Public Property DescriptionText As String = ""
    Public Property TooltipText As String = ""
    Public Property Enabled As Boolean = True
    Public Property Visible As Boolean = True
    Public Property BeginGroup As Boolean
    ''' <summary>msoButtonDown (-1) or msoButtonUp (0).</summary>
    Public Property State As Integer
    Public Property Picture As Object
    Public Property Mask As Object

    Public ReadOnly Property Index As Integer
        Get
            Return pBar.Controls.Items.IndexOf(Me) + 1
        End Get
    End Property

    ''' <summary>Its position as Application.Caller gives it: the visible entries up to it, each group separator counting as one.</summary>
    Friend ReadOnly Property Position As Integer
        Get
            Dim lVisible = pBar.Controls.Items.Take(Index).Where(Function(c) c.Visible)
            Return lVisible.Count() + lVisible.Skip(1).Count(Function(c) c.BeginGroup)
        End Get
    End Property

    ''' <summary>Deleted itself or with the popup that holds it: Excel's reference to it is no longer valid.</summary>
    Friend ReadOnly Property IsDeleted As Boolean
        Get
            Return Index = 0 OrElse (pBar.Owner IsNot Nothing AndAlso pBar.Owner.IsDeleted)
        End Get
    End Property

    ''' <summary>The bar of a popup's entries.</summary>
    Public ReadOnly Property CommandBar As CommandBar
        Get
            If SubBar Is Nothing Then Throw ExcelError.Com("The control is no popup")
            If IsDeleted Then Throw ExcelError.Com("The control has been deleted")
            Return SubBar
        End Get
    End Property

    Public ReadOnly Property Controls As CommandBarControls
        Get
            Return CommandBar.Controls
        End Get
    End Property

    Public Sub Delete(Optional ByVal Temporary As Object = Nothing)
        pBar.Controls.Items.Remove(Me)
    End Sub

    ''' <summary>What a click on the control does; False when it is disabled.</summary>
    Friend Function Click() As Boolean
        If Not Enabled OrElse Not Visible Then
            Program.Log("'" & Caption & "' is disabled")
            Return False
        End If
        Program.Log("clicked '" & Caption & "'" & If(OnAction = "", "", " (" & OnAction & ")"))
        If OnAction <> "" Then pBar.Bars.Application.RunMacro(OnAction, New Object() {}, New Object() {Position, pBar.Name})
        Return True
    End Function
End Class
