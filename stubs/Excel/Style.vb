''' <summary>
''' Excel stand-in: a named cell style.
''' </summary>
Public Class Style
    Private ReadOnly pWorkbook As Workbook

    Friend Sub New(ByVal iWorkbook As Workbook, ByVal iName As String)
        pWorkbook = iWorkbook
        Name = iName
        Font.Palette = iWorkbook : Interior.Palette = iWorkbook : Borders.Palette = iWorkbook
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property Font As New Font()
    Public ReadOnly Property Interior As New Interior()
    Public ReadOnly Property Borders As New Borders()
    Public Property AddIndent As Boolean

    Public ReadOnly Property Value As String
        Get
            Return Name
        End Get
    End Property

    ''' <summary>Removes the style; its cells fall back to Normal, which cannot be deleted.</summary>
    Public Sub Delete()
        If Name = "Normal" Then Throw ExcelError.Com("The Normal style cannot be deleted")
        pWorkbook.Styles.Items.Remove(Me)
        For Each lSheet In pWorkbook.SheetList
            For Each lCell In lSheet.CellStore.Values
                If lCell.Style = Name Then lCell.Style = "Normal"
            Next
        Next
    End Sub

    Friend Sub CopyFrom(ByVal iStyle As Style)
        AddIndent = iStyle.AddIndent
        Font.CopyFrom(iStyle.Font)
        ' Only the interior's ColorIndex is copied in this stub, while Excel's Styles.Merge brings
        ' over the style's whole interior formatting.
        Interior.ColorIndex = iStyle.Interior.ColorIndex
        For Each i In iStyle.Borders.Edges.Keys
            Borders(i).ColorIndex = iStyle.Borders(i).ColorIndex
            Borders(i).LineStyle = iStyle.Borders(i).LineStyle
        Next
    End Sub
End Class
