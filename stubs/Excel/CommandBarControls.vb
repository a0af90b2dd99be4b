''' <summary>
''' Excel stand-in: the controls of a command bar, found by number or caption (the &amp;
''' accelerator does not matter).
''' </summary>
Public Class CommandBarControls
    Inherits ExcelCollection(Of CommandBarControl)

    Private ReadOnly pBar As CommandBar

    Friend Sub New(ByVal iBar As CommandBar)
        pBar = iBar
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As CommandBarControl) As String
        Return iItem.Caption
    End Function

    Protected Overrides Function NotFound(ByVal iIndex As Object) As Exception
        Return New ArgumentException("Value does not fall within the expected range: " & CStr(iIndex))
    End Function

    Friend Overrides Function Find(ByVal iIndex As Object) As CommandBarControl
        If TypeOf iIndex Is String Then
            Dim lCaption As String = CStr(iIndex).Replace("&", "")
            Return Items.FirstOrDefault(Function(c) String.Equals(c.Caption.Replace("&", ""), lCaption, StringComparison.OrdinalIgnoreCase))
        End If
        Return MyBase.Find(iIndex)
    End Function

    ''' <summary>A new control (Type 1 button, 10 popup), at the end or before the 1-based Before.</summary>
    Public Function Add(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBarControl
        Dim lControl As New CommandBarControl(pBar, If(Type Is Nothing, 1, CInt(Type)))
        If Before Is Nothing Then
            Items.Add(lControl)
        Else
            Dim i As Integer = CInt(Before)
            If i < 1 OrElse i > Items.Count + 1 Then Throw New ArgumentException("Before is out of range: " & i)
            Items.Insert(i - 1, lControl)
        End If
        Return lControl
    End Function
End Class
