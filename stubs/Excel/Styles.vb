''' <summary>
''' Excel stand-in: the cell styles of a workbook.
''' </summary>
Public Class Styles
    Inherits ExcelCollection(Of Style)

    Private ReadOnly pWorkbook As Workbook

    Friend Sub New(ByVal iWorkbook As Workbook)
        pWorkbook = iWorkbook
        Items.Add(New Style(iWorkbook, "Normal"))
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As Style) As String
        Return iItem.Name
    End Function

    Public Function Add(ByVal Name As String) As Style
        If Find(Name) IsNot Nothing Then Throw ExcelError.Com("A style named " & Name & " already exists")
        Dim lStyle As New Style(pWorkbook, Name)
        Items.Add(lStyle)
        Return lStyle
    End Function

    ''' <summary>Copies every style of another workbook into this one, replacing those of the same name.</summary>
    Public Sub Merge(ByVal Workbook As Workbook)
        For Each lStyle In Workbook.Styles.Items
            Dim lOwn As Style = Find(lStyle.Name)
            If lOwn Is Nothing Then
                lOwn = New Style(pWorkbook, lStyle.Name)
                Items.Add(lOwn)
            End If
            lOwn.CopyFrom(lStyle)
        Next
    End Sub
End Class
