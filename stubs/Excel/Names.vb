''' <summary>
''' Excel stand-in: the defined names of a workbook, or those that belong to one of its sheets
''' (written Sheet!Name).
''' </summary>
Public Class Names
    Inherits ExcelCollection(Of Name)

    Private ReadOnly pWorkbook As Workbook
    Private ReadOnly pSheet As Worksheet

    Friend Sub New(ByVal iWorkbook As Workbook, Optional ByVal iSheet As Worksheet = Nothing)
        MyBase.New(If(iSheet Is Nothing, Nothing, iWorkbook.Names.Items))
        pWorkbook = iWorkbook
        pSheet = iSheet
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As Name) As String
        Return iItem.Name
    End Function

    Friend Overrides Function Listed() As List(Of Name)
        If pSheet Is Nothing Then Return Items
        Return Items.Where(Function(n) n.Name.StartsWith(pSheet.Name & "!", StringComparison.OrdinalIgnoreCase) OrElse n.Name.StartsWith("'" & pSheet.Name.Replace("'", "''") & "'!", StringComparison.OrdinalIgnoreCase)).ToList()
    End Function

    ''' <summary>Defines (or redefines) a name: RefersTo is a range, a formula (=…) or a text constant.</summary>
    Public Function Add(ByVal Name As String, ByVal RefersTo As Object) As Name
        Dim lRefersTo As String
        If TypeOf RefersTo Is Range Then
            Dim lRange As Range = CType(RefersTo, Range)
            lRefersTo = "='" & lRange.Worksheet.Name.Replace("'", "''") & "'!" & lRange.Address
        ElseIf CStr(RefersTo).StartsWith("=") Then
            lRefersTo = CStr(RefersTo)
        Else
            lRefersTo = "=""" & CStr(RefersTo).Replace("""", """""") & """"
        End If
        Dim lName As Name = Find(Name)
        If lName Is Nothing Then
            lName = New Name(pWorkbook, Name)
            Items.Add(lName)
        End If
        lName.Value = lRefersTo
        pWorkbook.Saved = False
        Return lName
    End Function
End Class
