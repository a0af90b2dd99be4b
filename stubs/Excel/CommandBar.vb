''' <summary>
''' Excel stand-in: a command bar: the menu bar (Position 6), a toolbar, a popup menu
''' (Position 5) or the bar that holds the entries of a popup control.
''' </summary>
Public Class CommandBar
    Private ReadOnly pBars As CommandBars
    Private pName As String
    ''' <summary>The popup control whose entries the bar holds.</summary>
    Friend Owner As CommandBarControl

    Friend Sub New(ByVal iBars As CommandBars, ByVal iName As String, ByVal iPosition As Integer)
        pBars = iBars
        pName = iName
        Position = iPosition
        Controls = New CommandBarControls(Me)
    End Sub

    Public Property Name As String
        Get
            Return If(Owner Is Nothing, pName, Owner.Caption)
        End Get
        Set(ByVal value As String)
            pName = value
        End Set
    End Property

    Public Property Position As Integer
    Public Property Visible As Boolean = True
    Public Property Left As Integer
    Public Property Top As Integer
    Public Property RowIndex As Integer
    Public ReadOnly Property Controls As CommandBarControls

    Friend ReadOnly Property Bars As CommandBars
        Get
            Return pBars
        End Get
    End Property

    Public Sub Delete()
        pBars.Items.Remove(Me)
    End Sub

    ''' <summary>
    ''' Shows the popup menu: the user's choice for the next menu (Program.Choice) picks the
    ''' entry that is run; with no choice, or none that fits, the menu is dismissed.
    ''' </summary>
    Public Sub ShowPopup(Optional ByVal x As Object = Nothing, Optional ByVal y As Object = Nothing)
        Dim lChoice As String = Program.TakeChoice()
        Program.Log("popup " & Name & ": " & String.Join(" | ", Controls.Items.Where(Function(c) c.Visible).Select(Function(c) c.Caption)))
        Dim lControl As CommandBarControl = If(lChoice Is Nothing, Nothing, Controls.Find(lChoice))
        If lControl Is Nothing Then
            Program.Log("popup dismissed")
        Else
            lControl.Click()
        End If
    End Sub

    ''' <summary>The controls of the bar, and with iDeep those of its popups.</summary>
    Friend Function AllControls(ByVal iDeep As Boolean) As List(Of CommandBarControl)
        Dim lControls As New List(Of CommandBarControl)
        For Each c In Controls.Items
            lControls.Add(c)
            If iDeep AndAlso c.SubBar IsNot Nothing Then lControls.AddRange(c.SubBar.AllControls(True))
        Next
        Return lControls
    End Function
End Class
