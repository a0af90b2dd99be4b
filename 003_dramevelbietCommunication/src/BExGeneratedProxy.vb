Imports System.Reflection
Imports SAP.Middleware.Connector

''' <summary>
''' Base of the generated RFC proxies. A proxy method creates its function module through the
''' destination's repository, sets the imports and tables, invokes it (raising RFCStarted and
''' RFCEnded around the call) and reads the exports and tables back. Structures and table rows
''' are copied field by field: the public properties of the data classes are the fields. The
''' bytes that pass are counted per destination.
''' </summary>
Public MustInherit Class BExGeneratedProxy

    Private Shared ReadOnly mBytesTransferred As New Dictionary(Of RfcDestination, Long)

    Public Property NCoDestination As RfcDestination

    ''' <summary>Bytes sent to and received from the destination so far.</summary>
    Friend Shared Function BytesTransferred(ByVal iDestination As RfcDestination) As Long
        SyncLock mBytesTransferred
            If iDestination Is Nothing OrElse Not mBytesTransferred.ContainsKey(iDestination) Then Return 0
            Return mBytesTransferred(iDestination)
        End SyncLock
    End Function

    Private Function Counted(ByVal iValue As Object) As Object
        Dim lBytes As Long
        If TypeOf iValue Is Byte() Then
            lBytes = CType(iValue, Byte()).Length
        ElseIf iValue IsNot Nothing Then
            lBytes = Text.Encoding.UTF8.GetByteCount(iValue.ToString)
        End If
        SyncLock mBytesTransferred
            If Not mBytesTransferred.ContainsKey(NCoDestination) Then mBytesTransferred.Add(NCoDestination, 0)
            mBytesTransferred(NCoDestination) += lBytes
        End SyncLock
        Return iValue
    End Function

    Protected Function CreateFunction(ByVal iName As String) As IRfcFunction
        Return NCoDestination.Repository.GetFunctionMetadata(iName).CreateFunction()
    End Function

    Protected Sub Invoke(ByVal iFunction As IRfcFunction, ByVal iName As String)
        CommunicationFactory.RaiseRFCStarted(iName, iFunction)
        Try
            iFunction.Invoke(NCoDestination)
        Finally
            CommunicationFactory.RaiseRFCEnded(iName, iFunction)
        End Try
    End Sub

    ''' <summary>Sets an import; Nothing leaves it initial.</summary>
    Protected Sub SetImport(ByVal iFunction As IRfcFunction, ByVal iName As String, ByVal iValue As Object)
        If iValue IsNot Nothing Then iFunction.SetValue(iName, Counted(iValue))
    End Sub

    Protected Function GetExport(ByVal iFunction As IRfcFunction, ByVal iName As String) As Object
        Return Counted(iFunction.GetValue(iName))
    End Function

    Private Shared Function Fields(ByVal iRow As Object) As PropertyInfo()
        Return iRow.GetType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
    End Function

    Private Sub RowToStructure(ByVal iRow As Object, ByVal cStructure As IRfcStructure)
        For Each lField As PropertyInfo In Fields(iRow)
            Dim lValue As Object = lField.GetValue(iRow, Nothing)
            If lValue IsNot Nothing Then cStructure.SetValue(lField.Name, Counted(lValue))
        Next
    End Sub

    Private Sub StructureToRow(ByVal iStructure As IRfcStructure, ByVal cRow As Object)
        For Each lField As PropertyInfo In Fields(cRow)
            Dim lValue As Object = Counted(iStructure.GetValue(lField.Name))
            If lValue IsNot Nothing AndAlso lField.CanWrite Then
                If lField.PropertyType IsNot GetType(Object) Then lValue = Convert.ChangeType(lValue, lField.PropertyType)
                lField.SetValue(cRow, lValue, Nothing)
            End If
        Next
    End Sub

    Protected Sub SetStructure(ByVal iFunction As IRfcFunction, ByVal iName As String, ByVal iRow As Object)
        If iRow IsNot Nothing Then RowToStructure(iRow, iFunction.GetStructure(iName))
    End Sub

    Protected Sub GetStructure(ByVal iFunction As IRfcFunction, ByVal iName As String, ByVal cRow As Object)
        StructureToRow(iFunction.GetStructure(iName), cRow)
    End Sub

    ''' <summary>Appends the rows of a table parameter; Nothing sends it empty.</summary>
    Protected Sub SetTable(ByVal iFunction As IRfcFunction, ByVal iName As String, ByVal iTable As BExTable)
        If iTable Is Nothing Then Return
        Dim lTable As IRfcTable = iFunction.GetTable(iName)
        For Each lRow As Object In iTable
            lTable.Append()
            RowToStructure(lRow, lTable(lTable.RowCount - 1))
        Next
    End Sub

    ''' <summary>Replaces the rows of the table with those the backend returned.</summary>
    Protected Sub GetTable(ByVal iFunction As IRfcFunction, ByVal iName As String, ByVal cTable As BExTable)
        Dim lTable As IRfcTable = iFunction.GetTable(iName)
        cTable.Clear()
        For i As Integer = 0 To lTable.RowCount - 1
            Dim lRow As Object = Activator.CreateInstance(cTable.RowType)
            StructureToRow(lTable(i), lRow)
            CType(cTable, IList).Add(lRow)
        Next
    End Sub

End Class
