''' <summary>
''' Excel stand-in: the open workbooks. Macro workbooks (add-ins) are found by name but are not
''' counted or listed.
''' </summary>
Public Class Workbooks
    Inherits ExcelCollection(Of Workbook)

    Private ReadOnly pApplication As Application

    Friend Sub New(ByVal iApplication As Application)
        pApplication = iApplication
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As Workbook) As String
        Return iItem.Name
    End Function

    Friend Overrides Function Listed() As List(Of Workbook)
        Return Items.Where(Function(w) Not w.IsAddin).ToList()
    End Function

    ''' <summary>A new workbook with one empty sheet, made active.</summary>
    Public Function Add() As Workbook
        Dim lBook As New Workbook(pApplication, FreeName("Book"), True)
        lBook.Saved = True
        Items.Add(lBook)
        pApplication.OnNewWorkbook(lBook)
        pApplication.Activate(lBook)
        Return lBook
    End Function

    ''' <summary>Opens a workbook file (the stand-in's own format); a workbook already open under that name is activated.</summary>
    Public Function Open(ByVal Filename As String) As Workbook
        Dim lPath As String = IO.Path.GetFullPath(Filename.Replace("\"c, "/"c)) ' a Windows path (as the add-in builds them) works too
        Dim lOpen As Workbook = Find(IO.Path.GetFileName(lPath))
        If lOpen IsNot Nothing Then
            pApplication.Activate(lOpen)
            Return lOpen
        End If
        If Not IO.File.Exists(lPath) Then Throw ExcelError.Com("'" & Filename & "' could not be found.")
        Dim lBook As Workbook = WorkbookFile.Load(pApplication, lPath)
        lBook.Rename(IO.Path.GetFileName(lPath), Workbook.Folder(Filename, lPath))
        lBook.Saved = True
        Items.Add(lBook)
        pApplication.OnWorkbookOpen(lBook)
        pApplication.Activate(lBook)
        Return lBook
    End Function
End Class
