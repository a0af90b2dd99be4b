''' <summary>Where an exception applies on a characteristic: all nodes and values, nodes only, totals only, a fixed value or a level.</summary>
Public Class BExCharacteristicRestriction

    Public Enum BExChaRestrictionOperator
        AllHierarchyNodesAndMasterData = 0
        AllHierarchyNodes = 1
        TotalsOnly = 2
        FixedValue = 3
        Level = 4
    End Enum

    Public Property Iobjnm As String
    Public Property [Operator] As BExChaRestrictionOperator
    Public Property ValueExt As String

End Class
