Imports System.Xml

''' <summary>
''' The conditions of a request: those of the query definition (CONDITION elements) and those
''' created in the workbook. A workbook keeps them (and the exceptions) as BExDeSer_Con records.
''' </summary>
Public Class BExConditions
    Implements IEnumerable

    Private pRequest As BExRequest
    Private pList As List(Of BExCondition)
    Friend Pending As BExDeSer_Con()

    Friend Sub New(ByVal iRequest As BExRequest)
        pRequest = iRequest
    End Sub

    ''' <summary>The conditions, read from the kept records or the query definition once the query is there.</summary>
    Private ReadOnly Property List As List(Of BExCondition)
        Get
            If pList Is Nothing Then
                If pRequest.Definition Is Nothing Then Return New List(Of BExCondition)
                pList = Load(pRequest, Pending, "C", "CONDITION", AddressOf BExCondition.FromXml)
            End If
            Return pList
        End Get
    End Property

    ''' <summary>Conditions (TYPE C) or exceptions (E): from kept records when there are any, else from the query definition's elements.</summary>
    Friend Shared Function Load(Of T)(ByVal iRequest As BExRequest, ByVal iRecords As BExDeSer_Con(), ByVal iType As String, ByVal iElementName As String, _
                                      ByVal iFromXml As Func(Of BExRequest, XmlElement, Boolean, T)) As List(Of T)
        If iRecords Is Nothing Then Return (From lElement As XmlElement In iRequest.Definition.SelectNodes(iElementName) Select iFromXml(iRequest, lElement, True)).ToList
        Dim lDocument As New XmlDocument
        Return (From lRecord In iRecords Where lRecord.TYPE = iType Select iFromXml(iRequest, CType(lDocument.ReadNode(New XmlTextReader(New IO.StringReader(lRecord.DEFINITION))), XmlElement), lRecord.STATIC = "X")).ToList
    End Function

    Default Public ReadOnly Property Item(ByVal iElementUId As String) As BExCondition
        Get
            Return List.FirstOrDefault(Function(c) c.ElementUId = iElementUId)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.ToList.GetEnumerator
    End Function

    ''' <summary>A new, inactive condition for all characteristics independently.</summary>
    Public Function AddNew() As BExCondition
        Dim lCondition As New BExCondition(pRequest, Guid.NewGuid.ToString("N").ToUpperInvariant, False)
        lCondition.Characteristics.NewCharacteristic("")
        List.Add(lCondition)
        Return lCondition
    End Function

    Public Sub Remove(ByVal iCondition As BExCondition)
        List.Remove(iCondition)
        pRequest.Invalidate()
    End Sub

    ''' <summary>Applies the active conditions to a computed result.</summary>
    Friend Sub Apply(ByVal iResult As BExResult)
        For Each lCondition As BExCondition In List
            If lCondition.Active <> BExCondition.BExConditionState.Inactive Then lCondition.Apply(iResult)
        Next
    End Sub

    ''' <summary>Puts the conditions and exceptions of the request into its stored state as records.</summary>
    Friend Sub Serialize(ByRef cDeSer As BExDeSer_Request)
        Dim lRecords As New List(Of BExDeSer_Con)
        For Each lCondition As BExCondition In List
            lRecords.Add(New BExDeSer_Con With {.ELTUID = lCondition.ElementUId, .TYPE = "C", .TEXT = lCondition.Text, _
                .ACTIVE = If(lCondition.Active = BExCondition.BExConditionState.Inactive, "", "X"), .STATIC = If(lCondition.Static, "X", ""), .DEFINITION = lCondition.ToXml.OuterXml})
        Next
        For Each lException As BExException In pRequest.Exceptions
            lRecords.Add(New BExDeSer_Con With {.ELTUID = lException.ElementUId, .TYPE = "E", .TEXT = lException.Text, _
                .ACTIVE = If(lException.Active, "X", ""), .STATIC = If(lException.Static, "X", ""), .DEFINITION = lException.ToXml.OuterXml})
        Next
        cDeSer.Conditions = lRecords.ToArray
    End Sub

    ''' <summary>Takes kept records; they replace the query's conditions and exceptions once the query is read.</summary>
    Friend Sub Deserialize(ByVal iDeSer As BExDeSer_Request)
        If iDeSer.Conditions Is Nothing Then Return
        Pending = iDeSer.Conditions
        pList = Nothing
        pRequest.Exceptions.Pending = iDeSer.Conditions
    End Sub

End Class
