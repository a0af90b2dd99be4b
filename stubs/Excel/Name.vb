''' <summary>
''' Excel stand-in: a defined name of a workbook.
''' </summary>
Public Class Name
    Private ReadOnly pWorkbook As Workbook

    Friend Sub New(ByVal iWorkbook As Workbook, ByVal iName As String)
        pWorkbook = iWorkbook
        Name = iName
    End Sub

    Public ReadOnly Property Name As String
    ''' <summary>What the name refers to, as a formula: =Sheet1!$A$1 or ="text".</summary>
    Public Property Value As String
    Public Property Comment As String = ""

    ''' <summary>The range the name refers to; Excel's error when it refers to no range.</summary>
    Public ReadOnly Property RefersToRange As Range
        Get
            Dim lSheet As Worksheet = Nothing
            Dim lAddress As String = ""
            Try
                lAddress = pWorkbook.Application.ResolveSheet(Value.TrimStart("="c), lSheet, pWorkbook)
            Catch ex As COMException
            End Try
            If lSheet Is Nothing OrElse lSheet.Parent IsNot pWorkbook Then Throw ExcelError.Com("The name " & Name & " refers to no range")
            Return CType(lSheet.Range(lAddress), Range)
        End Get
    End Property

    Public Sub Delete()
        pWorkbook.Names.Items.Remove(Me)
        pWorkbook.Saved = False
    End Sub
End Class
