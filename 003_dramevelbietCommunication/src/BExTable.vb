Imports System.Reflection

''' <summary>
''' Base of every RFC table: a list of rows whose public properties are the fields. It sorts by a
''' field and exports to a DataSet, one DataTable named after the row type (the ABAP structure).
''' </summary>
Public MustInherit Class BExTable
    Inherits CollectionBase

    ''' <summary>The row type of an empty table; a table of loosely typed rows takes its first row's type.</summary>
    Friend MustOverride ReadOnly Property RowType As Type

    Private Function ActualRowType() As Type
        If Count > 0 Then Return InnerList(0).GetType
        Return RowType
    End Function

    ''' <summary>Sorts the rows by the text of a field, keeping the order of equal rows; "D" sorts descending.</summary>
    Public Sub SortBy(ByVal iFieldName As String, ByVal iDirection As String)
        Dim lField As PropertyInfo = ActualRowType.GetProperty(iFieldName)
        Dim lKey As Func(Of Object, String) = Function(r) CStr(lField.GetValue(r, Nothing))
        Dim lRows As List(Of Object)
        If iDirection = "D" Then
            lRows = InnerList.Cast(Of Object).OrderByDescending(lKey, StringComparer.Ordinal).ToList
        Else
            lRows = InnerList.Cast(Of Object).OrderBy(lKey, StringComparer.Ordinal).ToList
        End If
        InnerList.Clear()
        InnerList.AddRange(lRows)
    End Sub

    Public Function ToDataSet() As DataSet
        Return ToDataSet(New DataSet)
    End Function

    ''' <summary>Adds this table to the DataSet: a column per field, a row per row.</summary>
    Public Function ToDataSet(ByVal cDataSet As DataSet) As DataSet
        Dim lFields() As PropertyInfo = ActualRowType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
        Dim lTable As New DataTable(ActualRowType.Name)
        For Each lField As PropertyInfo In lFields
            lTable.Columns.Add(lField.Name, lField.PropertyType)
        Next
        For Each lRow As Object In InnerList
            lTable.Rows.Add(lFields.Select(Function(f) If(f.GetValue(lRow, Nothing), DBNull.Value)).ToArray)
        Next
        cDataSet.Tables.Add(lTable)
        Return cDataSet
    End Function

End Class

''' <summary>An RFC table of typed rows.</summary>
Public MustInherit Class BExTable(Of TRow)
    Inherits BExTable

    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As TRow
        Get
            Return CType(List(iIndex), TRow)
        End Get
    End Property

    Public Function Add(ByVal iRow As TRow) As Integer
        Return List.Add(iRow)
    End Function

    Friend Overrides ReadOnly Property RowType As Type
        Get
            Return GetType(TRow)
        End Get
    End Property

End Class
