''' <summary>
''' Which characteristics a condition applies to: all characteristics of the drilldown independently,
''' the most detailed ones of the rows or columns, or one assigned characteristic.
''' </summary>
Public Class BExConditionCharacteristic

    Public Enum BExConditionInfoObject
        Independent = 0
        MostDetailedRows = 1
        MostDetailedColumns = 2
        Assigned = 3
    End Enum

    Private pInfoObject As BExConditionInfoObject
    Private pDimension As BExDimension
    Friend Name As String

    ''' <summary>iName: "" (independent), 1ROW, 1COLUMN or the InfoObject of an assigned characteristic.</summary>
    Friend Sub New(ByVal iRequest As BExRequest, ByVal iName As String)
        Name = iName
        Select Case iName
            Case "" : pInfoObject = BExConditionInfoObject.Independent
            Case "1ROW" : pInfoObject = BExConditionInfoObject.MostDetailedRows
            Case "1COLUMN" : pInfoObject = BExConditionInfoObject.MostDetailedColumns
            Case Else
                pInfoObject = BExConditionInfoObject.Assigned
                pDimension = iRequest.Dimensions(iName)
        End Select
    End Sub

    Public ReadOnly Property InfoObject As BExConditionInfoObject
        Get
            Return pInfoObject
        End Get
    End Property

    Public ReadOnly Property Dimension As BExDimension
        Get
            Return pDimension
        End Get
    End Property

End Class
