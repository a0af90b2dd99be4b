Imports dramevel.bi.et.analyzer.api

Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>
    ''' A selector's context and its selection object, the characteristic. The values come from the engine's
    ''' dimension: a data provider's, or one made for the InfoObject with the master data the backend serves. They
    ''' are the structure's members, the nodes of the hierarchy (while IsHierarchyActive) or the master data.
    ''' </summary>
    Friend Class SelContext
        Implements ISelContext, ISelAttribute

        ''' <summary>A value to choose: key, text and, for a hierarchy's text node, the node's InfoObject.</summary>
        Friend Class Value
            ''' <summary>
            ''' The key is the member's ElementUID for a structure, the node name for a hierarchy,
            ''' and the characteristic key for master data.
            ''' </summary>
            Friend Key As String
            Friend Text As String
            ''' <summary>
            ''' Stays empty unless AddNodes finds a node whose Iobjnm is BExHierarchy.cTextNode.
            ''' </summary>
            Friend NodeIobjnm As String = ""
        End Class

        ''' <summary>
        ''' An empty InfoObject turns AllowValueHelp off.
        ''' </summary>
        Friend ReadOnly InfoObject As String
        ''' <summary>
        ''' The key that Values looks up in the dimension's Hierarchies: the SID, the hierarchy
        ''' name, or "name version" when it comes from the factory, or the dimension's HierarchySID.
        ''' </summary>
        Private ReadOnly pHierarchy As String
        ''' <summary>
        ''' True only for the InfoObject constructor, so only then does the Dimension getter build,
        ''' and later rebuild, a dimension; a data provider's dimension is never replaced.
        ''' </summary>
        Private ReadOnly pOwnDimension As Boolean
        Private pDimension As BExDimension
        ''' <summary>
        ''' Cache of the list that Values builds; set to Nothing whenever the dimension is rebuilt.
        ''' </summary>
        Private pValues As List(Of Value)

        ''' <summary>
        ''' Leaves pDimension Nothing and MetaDataLoaded False, so the first use of Dimension
        ''' fetches the master data from the backend.
        ''' </summary>
        Friend Sub New(ByVal iInfoObject As String, ByVal iHierarchy As String)
            InfoObject = iInfoObject
            pHierarchy = iHierarchy
            pOwnDimension = True
        End Sub

        ''' <summary>
        ''' Takes over the dimension's hierarchy state and counts its data as loaded, so Values
        ''' reads it once and then reuses the list until MetaDataLoaded is reset.
        ''' </summary>
        Friend Sub New(ByVal iDimension As BExDimension)
            InfoObject = iDimension.InfoObject
            pHierarchy = iDimension.HierarchySID
            pDimension = iDimension
            IsHierarchyActive = iDimension.HierarchyActive
            MetaDataLoaded = True
        End Sub

        Public Property DisplayFormat As SELTPresentation Implements ISelContext.DisplayFormat
        Public Property SelectorType As SELTSelectorType Implements ISelContext.SelectorType

        Public ReadOnly Property SelectionObject As ISelAttribute Implements ISelContext.SelectionObject
            Get
                ' The context is its own selection object, so a change through SelectionObject
                ' changes this context.
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' By default a selection may exclude values and may hold any number of single values,
        ''' ranges and hierarchy nodes.
        ''' </summary>
        Public Property AllowExcludeOption As Boolean = True Implements ISelAttribute.AllowExcludeOption
        Public Property AllowVariables As Boolean Implements ISelAttribute.AllowVariables
        Public Property HierMultiplicity As SELTMultiplicity = SELTMultiplicity.Multiple Implements ISelAttribute.HierMultiplicity
        Public Property IsHierarchyActive As Boolean Implements ISelAttribute.IsHierarchyActive
        Public Property MetaDataLoaded As Boolean Implements ISelAttribute.MetaDataLoaded
        Public Property RangeMultiplicity As SELTMultiplicity = SELTMultiplicity.Multiple Implements ISelAttribute.RangeMultiplicity
        Public Property ReadMode As SELTReadMode Implements ISelAttribute.ReadMode
        Public Property SessionHandle As String = "" Implements ISelAttribute.SessionHandle
        Public Property ValueMultiplicity As SELTMultiplicity = SELTMultiplicity.Multiple Implements ISelAttribute.ValueMultiplicity

        Public ReadOnly Property AllowValueHelp As Boolean Implements ISelAttribute.AllowValueHelp
            Get
                Return InfoObject <> ""
            End Get
        End Property

        ''' <summary>The dimension the values come from (made again when MetaDataLoaded was reset).</summary>
        Friend ReadOnly Property Dimension As BExDimension
            Get
                ' Rebuilds when the dimension is owned and either none exists yet or
                ' MetaDataLoaded was set back to False; clearing pValues then makes Values read
                ' the new master data.
                If pOwnDimension AndAlso (pDimension Is Nothing OrElse Not MetaDataLoaded) Then
                    pDimension = New BExDimension(Nothing, InfoObject, InfoObject)
                    pDimension.SetMasterData(BExRequest.Backend("GET_MASTER_DATA", "IOBJNM", InfoObject))
                    pValues = Nothing
                End If
                Return pDimension
            End Get
        End Property

        Friend Function Values() As List(Of Value)
            ' Dimension is read first because its getter may rebuild the dimension and clear
            ' pValues, and the cache check below has to see that.
            Dim lDimension As BExDimension = Dimension
            ' The cache is reused only while MetaDataLoaded is True; setting it to False forces a
            ' new read.
            If pValues IsNot Nothing AndAlso MetaDataLoaded Then Return pValues
            pValues = New List(Of Value)
            ' Uses the hierarchy named by pHierarchy and falls back to the dimension's current
            ' hierarchy when that lookup gives Nothing.
            Dim lHierarchy As BExHierarchy = If(lDimension.Hierarchies(pHierarchy), lDimension.CurrentHierarchy)
            ' Structure members come first; hierarchy nodes are used only while IsHierarchyActive
            ' and a hierarchy was found; otherwise the master data keys with their default texts.
            If lDimension.IsStructure Then
                For Each lMember As BExMember In lDimension.Members
                    pValues.Add(New Value With {.Key = lMember.ElementUID, .Text = lMember.Text})
                Next
            ElseIf IsHierarchyActive AndAlso lHierarchy IsNot Nothing Then
                ' Nodes are added depth-first with each parent before its subtree: a root R with
                ' children A (child A1) and B gives R, A, A1, B.
                AddNodes(lHierarchy.Roots)
            Else
                For Each lKey As String In lDimension.CharacteristicMembers.Keys
                    pValues.Add(New Value With {.Key = lKey, .Text = lDimension.CharacteristicMembers.Text(lKey, BExDimension.BExDimensionTextType.DEFAULT)})
                Next
            End If
            ' Marks the list as loaded so the next call returns it unchanged.
            MetaDataLoaded = True
            Return pValues
        End Function

        Private Sub AddNodes(ByVal iNodes As List(Of BExHierarchy.Node))
            For Each lNode As BExHierarchy.Node In iNodes
                ' NodeIobjnm only ever receives the text-node marker; any other Iobjnm is stored
                ' as "".
                pValues.Add(New Value With {.Key = lNode.Name, .Text = lNode.Text, .NodeIobjnm = If(lNode.Iobjnm = BExHierarchy.cTextNode, lNode.Iobjnm, "")})
                AddNodes(lNode.Children)
            Next
        End Sub

        ''' <summary>A value as the selector shows it (DisplayFormat; Default: key and text).</summary>
        Friend Function Display(ByVal iValue As Value) As String
            ' An empty text, or a text equal to the key, shows the key alone in every format,
            ' which avoids output such as "DE DE".
            If iValue.Text = "" OrElse iValue.Text = iValue.Key Then Return iValue.Key
            Select Case DisplayFormat
                Case SELTPresentation.TechnicalName : Return iValue.Key
                Case SELTPresentation.Text : Return iValue.Text
                ' Key "DE" with text "Germany" gives "Germany DE" here, and "DE Germany" in the
                ' case below.
                Case SELTPresentation.TextKey : Return iValue.Text & " " & iValue.Key
                ' Covers both Default and KeyText.
                Case Else : Return iValue.Key & " " & iValue.Text
            End Select
        End Function

        ''' <summary>The key of a value given as key, as shown or as text; Nothing when the characteristic has no such value.</summary>
        Friend Function KeyOf(ByVal iValue As String) As String
            ' The first pass looks for an exact key match, which is case-sensitive.
            Dim lValue As Value = Values.FirstOrDefault(Function(v) v.Key = iValue)
            ' The second pass compares each value's displayed form or its text, ignoring case; the
            ' first value in list order wins, so "de germany" finds DE in the Default format.
            If lValue Is Nothing Then lValue = Values.FirstOrDefault(Function(v) String.Equals(Display(v), iValue, StringComparison.CurrentCultureIgnoreCase) OrElse String.Equals(v.Text, iValue, StringComparison.CurrentCultureIgnoreCase))
            ' Gives Nothing when neither pass finds a value.
            Return If(lValue Is Nothing, Nothing, lValue.Key)
        End Function

    End Class

End Namespace
