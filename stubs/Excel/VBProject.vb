''' <summary>
''' Excel stand-in: the macro project of a workbook: its code modules (the workbook's, each
''' sheet's and added ones, kept as text, never run) and its references.
''' </summary>
Public Class VBProject
    Private ReadOnly pWorkbook As Workbook
    Friend ReadOnly Modules As New List(Of VBComponent)
    Friend ReadOnly ReferenceList As New List(Of String)

    Friend Sub New(ByVal iWorkbook As Workbook)
        pWorkbook = iWorkbook
    End Sub

    ''' <summary>0: not locked.</summary>
    Public ReadOnly Property Protection As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>The document module of the workbook or of a sheet (by its code name), made when first asked for.</summary>
    Friend Function DocumentModule(ByVal iName As String) As VBComponent
        Dim lModule As VBComponent = Modules.FirstOrDefault(Function(m) String.Equals(m.Name, iName, StringComparison.OrdinalIgnoreCase))
        If lModule Is Nothing AndAlso (iName = "ThisWorkbook" OrElse pWorkbook.SheetList.Any(Function(s) String.Equals(s.CodeName, iName, StringComparison.OrdinalIgnoreCase))) Then
            lModule = New VBComponent(100) With {.Name = iName}
            Modules.Add(lModule)
        End If
        Return lModule
    End Function

    Public ReadOnly Property VBComponents As VBComponents
        Get
            DocumentModule("ThisWorkbook")
            For Each lSheet In pWorkbook.SheetList : DocumentModule(lSheet.CodeName) : Next
            Return New VBComponents(Me)
        End Get
    End Property

    Public ReadOnly Property References As References
        Get
            Return New References(Me)
        End Get
    End Property
End Class
