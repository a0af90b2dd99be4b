''' <summary>
''' Excel stand-in: the script blocks stored on a sheet.
''' </summary>
Public Class Scripts
    Inherits ExcelCollection(Of Script)

    Friend Sub New(ByVal iSheet As Worksheet)
        MyBase.New(iSheet.ScriptList)
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As Script) As String
        Return iItem.Id
    End Function

    ''' <summary>
    ''' Anchor, Location, Language and Extended are ignored here, unlike Excel, which keeps them.
    ''' </summary>
    Public Function Add(Optional ByVal Anchor As Object = Nothing, Optional ByVal Location As Object = Nothing, Optional ByVal Language As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Extended As Object = Nothing, Optional ByVal ScriptText As Object = Nothing) As Script
        Dim lScript As New Script(If(Id Is Nothing, "", CStr(Id))) With {.ScriptText = If(ScriptText Is Nothing, "", CStr(ScriptText))}
        Items.Add(lScript)
        Return lScript
    End Function
End Class
