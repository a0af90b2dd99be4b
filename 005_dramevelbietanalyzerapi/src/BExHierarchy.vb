
''' <summary>
''' A presentation hierarchy of a characteristic. Its nodes are read from the backend when the
''' hierarchy is first used: text nodes (InfoObject 0HIER_NODE) and leaves (the characteristic's values).
''' </summary>
Public Class BExHierarchy

    ''' <summary>
    ''' IsTextNode compares a node's IOBJNM against this name; a node with any other IOBJNM counts
    ''' as a value of the characteristic.
    ''' </summary>
    Friend Const cTextNode As String = "0HIER_NODE"

    ''' <summary>
    ''' One entry of the tree: Load sets Parent and Children in its second pass, and SetLevel sets
    ''' Level, counting roots as 1.
    ''' </summary>
    Friend Class Node
        Public Name As String
        Public Iobjnm As String
        Public Text As String
        Public Parent As Node
        Public Level As Integer
        Public Children As New List(Of Node)
    End Class

    Private pDimension As BExDimension
    Private pName As String
    Private pText As String
    Private pVersion As String
    Private pDateTo As String
    ''' <summary>
    ''' Nothing until Load has run, so Load uses it to run only once; it is keyed by the node's
    ''' NAME, and a later node with the same NAME replaces an earlier one.
    ''' </summary>
    Private pNodes As Dictionary(Of String, Node)
    ''' <summary>
    ''' Nodes whose PARENT names no loaded node, for example an empty PARENT, become roots.
    ''' </summary>
    Private pRoots As List(Of Node)

    Friend Sub New(ByVal iDimension As BExDimension, ByVal iHierarchy As XmlElement)
        pDimension = iDimension
        pName = iHierarchy.GetAttribute("NAME")
        pText = iHierarchy.GetAttribute("TEXT")
        pVersion = iHierarchy.GetAttribute("VERSION")
        pDateTo = iHierarchy.GetAttribute("DATETO")
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return pName
        End Get
    End Property

    ''' <summary>Name and version: the key the characteristic's Hierarchies are indexed by.</summary>
    Public ReadOnly Property Key As String
        Get
            ' For example, name H1 with version A gives "H1 A", and H1 with no version gives "H1".
            Return If(pVersion = "", pName, pName & " " & pVersion)
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            Return pText
        End Get
    End Property

    Public ReadOnly Property Version As String
        Get
            Return pVersion
        End Get
    End Property

    ''' <summary>Valid-to date, YYYYMMDD.</summary>
    Public ReadOnly Property DateTo As String
        Get
            Return pDateTo
        End Get
    End Property

    Public ReadOnly Property DateToDate As Date
        Get
            Dim lDate As Date
            ' The result of TryParseExact is not checked, so a DATETO that is not eight digits in
            ' yyyyMMdd form leaves lDate at the default Date value.
            Date.TryParseExact(pDateTo, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, lDate)
            Return lDate
        End Get
    End Property

    ''' <summary>Makes this the characteristic's hierarchy, active or not.</summary>
    Public Sub SetHierarchy(ByVal iActive As Boolean)
        pDimension.pCurrentHierarchy = Me
        ' Drill states are cleared before the new state is set, so none carry over from the
        ' previous hierarchy.
        pDimension.pDrillStates.Clear()
        pDimension.SetHierarchyState(If(iActive, BExDimension.BExHierarchyState.active, BExDimension.BExHierarchyState.inactive))
    End Sub

    Private Sub Load()
        If pNodes IsNot Nothing Then Return
        pNodes = New Dictionary(Of String, Node)
        pRoots = New List(Of Node)
        Dim lReply As XmlElement = BExRequest.Backend("GET_HIERARCHY", "IOBJNM", pDimension.InfoObject, "HIENM", pName, "VERSION", pVersion)
        ' The first pass registers every node by name, so the second pass can link a child even
        ' when its parent comes later in the reply.
        For Each lElement As XmlElement In lReply.SelectNodes("NODE")
            Dim lNode As New Node
            lNode.Name = lElement.GetAttribute("NAME")
            lNode.Iobjnm = lElement.GetAttribute("IOBJNM")
            lNode.Text = lElement.GetAttribute("TEXT")
            pNodes(lNode.Name) = lNode
        Next
        For Each lElement As XmlElement In lReply.SelectNodes("NODE")
            Dim lNode As Node = pNodes(lElement.GetAttribute("NAME"))
            Dim lParent As Node = Nothing
            If pNodes.TryGetValue(lElement.GetAttribute("PARENT"), lParent) Then
                lNode.Parent = lParent
                lParent.Children.Add(lNode)
            Else
                pRoots.Add(lNode)
            End If
        Next
        ' Levels go from the roots down: a root is 1, its children 2, and so on.
        For Each lRoot As Node In pRoots
            SetLevel(lRoot, 1)
        Next
    End Sub

    Private Sub SetLevel(ByVal iNode As Node, ByVal iLevel As Integer)
        iNode.Level = iLevel
        For Each lChild As Node In iNode.Children
            SetLevel(lChild, iLevel + 1)
        Next
    End Sub

    Friend ReadOnly Property Roots As List(Of Node)
        Get
            Load()
            Return pRoots
        End Get
    End Property

    Friend Function Find(ByVal iName As String) As Node
        Load()
        Dim lNode As Node = Nothing
        ' A Nothing name returns Nothing instead of reaching the dictionary lookup.
        If iName IsNot Nothing Then pNodes.TryGetValue(iName, lNode)
        Return lNode
    End Function

    Friend Function IsTextNode(ByVal iName As String) As Boolean
        Dim lNode As Node = Find(iName)
        Return lNode IsNot Nothing AndAlso lNode.Iobjnm = cTextNode
    End Function

    Friend Function NodeText(ByVal iName As String) As String
        Dim lNode As Node = Find(iName)
        ' A name not in the hierarchy is shown as itself.
        Return If(lNode Is Nothing, iName, lNode.Text)
    End Function

    Friend Function Level(ByVal iName As String) As Integer
        Dim lNode As Node = Find(iName)
        ' A name not in the hierarchy is treated like a root, at level 1.
        Return If(lNode Is Nothing, 1, lNode.Level)
    End Function

    Friend ReadOnly Property MaxLevel As Integer
        Get
            Load()
            ' An empty hierarchy gives 0, because Max throws on an empty sequence.
            Return If(pNodes.Count = 0, 0, pNodes.Values.Max(Function(n) n.Level))
        End Get
    End Property

    ''' <summary>Whether the value iKey is a leaf below (or is) the node iAncestor.</summary>
    Friend Function IsBelow(ByVal iKey As String, ByVal iAncestor As String) As Boolean
        ' Walks up the parent chain from iKey: for a leaf K under node N under root R, IsBelow(K,
        ' R) checks K, then N, then R, and returns True; an unknown key returns False.
        Dim lNode As Node = Find(iKey)
        Do While lNode IsNot Nothing
            If lNode.Name = iAncestor Then Return True
            lNode = lNode.Parent
        Loop
        Return False
    End Function

End Class
