Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Input of a node reference change.</summary>
    Public Class RSOBJS_S_ALTER_NODE_REFS_RFC
        ''' <summary>
        ''' Carries the same OBJTYPE, OBJKEY, TECHNAME and TEXT fields as a tree node, so values can
        ''' be copied across from a node.
        ''' </summary>
        Public Property ACTION As String
        Public Property VIEW As String
        Public Property FOLDER As String
        Public Property OBJTYPE As String
        Public Property OBJKEY As String
        Public Property TECHNAME As String
        Public Property TEXT As String
    End Class

End Namespace
