Imports dramevel.bi.et.analyzer.api

Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>Makes the contexts a selector is opened with.</summary>
    Public Class SELContextFactory

        ''' <summary>
        ''' The context for a characteristic (InfoObject) with its master data; with a hierarchy (its name and
        ''' version, or its key iHierarchySID) the selector offers the hierarchy's nodes while IsHierarchyActive.
        ''' </summary>
        Public Shared Function GetDefaultContext(ByVal iCaller As SELTCaller, ByVal iInfoObject As String, Optional ByVal iInfoProvider As String = "", Optional ByVal iHierarchyName As String = "", Optional ByVal iHierarchyVersion As String = "", Optional ByVal iKeyDate As Date = Nothing, Optional ByVal iHierarchyNode As String = "", Optional ByVal iHierarchySID As String = "") As ISelContext
            Return New SelContext(iInfoObject, If(iHierarchySID <> "", iHierarchySID, If(iHierarchyVersion = "", iHierarchyName, iHierarchyName & " " & iHierarchyVersion)))
        End Function

        ''' <summary>The context for a data provider's dimension: its values, members or active hierarchy.</summary>
        Friend Shared Function GetContext(ByVal iDimension As BExDimension) As SelContext
            Return New SelContext(iDimension)
        End Function

    End Class

End Namespace
