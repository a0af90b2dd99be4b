''' <summary>
''' Excel stand-in: the sheets of a workbook (Workbook.Sheets and Workbook.Worksheets).
''' </summary>
Public Class Sheets
    Inherits ExcelCollection(Of Worksheet)

    Private ReadOnly pWorkbook As Workbook

    Friend Sub New(ByVal iWorkbook As Workbook)
        MyBase.New(iWorkbook.SheetList)
        pWorkbook = iWorkbook
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As Worksheet) As String
        Return iItem.Name
    End Function

    ''' <summary>A new empty sheet before the active one, made active.</summary>
    Public Function Add() As Worksheet
        Dim lSheet As New Worksheet(pWorkbook, FreeName("Sheet"))
        Dim i As Integer = Items.IndexOf(pWorkbook.ActiveWorksheet)
        Items.Insert(Math.Max(i, 0), lSheet)
        pWorkbook.Saved = False
        If pWorkbook.ActiveWorksheet Is Nothing Then
            pWorkbook.ActiveWorksheet = lSheet
        Else
            lSheet.Activate()
        End If
        Return lSheet
    End Function
End Class
