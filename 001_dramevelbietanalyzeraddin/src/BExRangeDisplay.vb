' A Windows Forms control that edits one worksheet range address for an Excel item. SetProperties
' must run first: it records the item and its workbook and sheet names, then loads the stored
' "RANGE" value. Each text change after that asks the worksheet to resolve the address and marks
' the box regular or italic. It also sets a tooltip and raises RangeEntered with the result.
' GetProperties writes the current text back under "RANGE".
Option Explicit On

Imports dramevel.bi.et.analyzer.api

Public Class BExRangeDisplay

#Region "Properties"
    Public Property Range() As String
        Get
            Return tbxRange.Text
        End Get
        Set(ByVal value As String)
            tbxRange.Text = value
        End Set
    End Property

    Private pItem As BExItem

    Private pWorkbookName As String
    Private pWorksheetName As String

    Private pCreatedFont As Font
#End Region

#Region "Events"
    Friend Event RangeEntered(ByVal iCorrect As Boolean)
#End Region

#Region "Construction/Destruction"
    Friend Sub New()
        InitializeComponent()
        Init()
    End Sub
#End Region

#Region "Get/SetProperties"
    ''' <summary>
    ''' GetProperties
    ''' </summary>
    Friend Sub GetProperties(ByVal iParameter As BExParameter)
        iParameter.Add("RANGE", 0, Range)
    End Sub

    ''' <summary>
    ''' SetProperties
    ''' </summary>
    Friend Sub SetProperties(ByVal iItem As BExExcelItem, Optional ByVal iParameter As BExParameter = Nothing)
        pItem = iItem

        pWorkbookName = CStr(iItem.Application.Workbook.Name)
        pWorksheetName = CStr(iItem.Worksheet.Name)

        If iParameter Is Nothing Then
            ' With no parameter, the stored range comes from the item's own serialized state.
            Dim lParameter As BExParameter = BExExcelItem.CopyTo(iItem.Serialize)

            ' An empty stored value leaves the box's current text unchanged.
            If lParameter.Item("RANGE") <> "" Then
                tbxRange.Text = lParameter.Item("RANGE")
            End If
        Else
            If iParameter.Item("RANGE") <> "" Then
                tbxRange.Text = iParameter.Item("RANGE")
            End If
        End If
    End Sub
#End Region

    Private Sub Init()
        InitAccessibility()
        InitTexts()
    End Sub

#Region "Accessibility"
    ''' <summary>
    ''' InitAccessibility
    ''' </summary>
    Private Sub InitAccessibility()
    End Sub
#End Region

    Private Sub InitTexts()
        lblRange.Text = BExAddInTexts.Range
    End Sub

    Private Sub tbxRange_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxRange.TextChanged
        ' Before SetProperties both names are Nothing, which VB treats as equal to "". Text
        ' changes made earlier are therefore ignored and raise no event.
        If pWorksheetName = "" OrElse pWorkbookName = "" Then Exit Sub

        Dim lCorrect As Boolean = True
        Dim lRange As Object = Nothing
        Try
            ' The text is trimmed before lookup, so " A1 " resolves like "A1". An address Excel
            ' rejects raises a COMException, which marks the input incorrect.
            lRange = CType(pItem, BExExcelItem).Worksheet.Range(Trim(tbxRange.Text))
        Catch e1 As System.Runtime.InteropServices.COMException
            lCorrect = False
            '' Could not find Range
        End Try

        If lRange IsNot Nothing Then
            ' The late-bound Parent check rejects addresses that resolve to a different sheet,
            ' such as one qualified with another sheet's name.
            If lRange.Parent.Name <> pWorksheetName Then
                lCorrect = False
            End If
        End If

        Dim lTooltipText As String = Nothing
        Dim lFont As Font = Nothing
        If lCorrect Then
            lFont = New Font("Microsoft Sans Serif", 8, FontStyle.Regular)
            lTooltipText = tbxRange.Text
        Else
            lFont = New Font("Microsoft Sans Serif", 8, FontStyle.Italic)
            lTooltipText = BExAddInTexts.PleaseEnterACorrectRange
        End If

        tbxRange.Font = lFont
        ' The previous font is disposed only after the new one is assigned. The box is never left
        ' holding a disposed font, and one font per change is released.
        If pCreatedFont IsNot Nothing Then
            pCreatedFont.Dispose()
        End If
        pCreatedFont = lFont

        ttpRangeDisplay.SetToolTip(tbxRange, lTooltipText)

        RaiseEvent RangeEntered(lCorrect)
    End Sub

End Class
