''' <summary>
''' Excel stand-in: the hyperlinks of a sheet (cell, address, screen tip).
''' </summary>
Public Class Hyperlinks
    Private ReadOnly pSheet As Worksheet

    Friend Sub New(ByVal iSheet As Worksheet)
        pSheet = iSheet
    End Sub

    Public Function Add(ByVal Anchor As Object, ByVal Address As String, Optional ByVal SubAddress As Object = Nothing, Optional ByVal ScreenTip As Object = Nothing, Optional ByVal TextToDisplay As Object = Nothing) As Object
        pSheet.HyperlinkList.RemoveAll(Function(h) h(0) = CStr(Anchor.Address))
        pSheet.HyperlinkList.Add({CStr(Anchor.Address), Address, If(ScreenTip Is Nothing, "", CStr(ScreenTip))})
        Return Nothing
    End Function
End Class
