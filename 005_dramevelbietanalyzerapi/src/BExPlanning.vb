Imports System.Xml
Imports dramevel.bi.et.Communication

''' <summary>
''' Planning on input-ready queries. Values typed into input-ready cells wait in the data provider's
''' change log; the transfer (VALUE_CHECK) turns each into a delta fact row on the cell's
''' characteristic values (new value less the cell's value) that the data provider keeps as plan
''' rows and adds to its facts; NEW_LINES adds new planning lines. SAVE_AREA writes the plan rows
''' to the backend (RSFEC_DATA_WRITE), RESET_AREA drops them, RESET_CHANGES only the typed values.
''' Planning functions and sequences (REVALUATE: a key figure by a percentage) add plan rows too;
''' SET_STATUS sets a plan's status on the backend.
''' </summary>
Friend NotInheritable Class BExPlanning

    Private Shared pPlanRows As New Runtime.CompilerServices.ConditionalWeakTable(Of BExDataProvider, List(Of String()))

    ''' <summary>The transferred, unsaved plan rows of a data provider (in its request's fact columns).</summary>
    Friend Shared Function PlanRows(ByVal iDataProvider As BExDataProvider) As List(Of String())
        Return pPlanRows.GetValue(iDataProvider, Function(d) New List(Of String()))
    End Function

    Friend Shared Function ContainsData(ByVal iDataProvider As BExDataProvider) As Boolean
        Return PlanRows(iDataProvider).Count > 0
    End Function

    ''' <summary>True when no typed value waits for the transfer; with iAsk the waiting values are transferred.</summary>
    Friend Shared Function CheckTransferred(ByVal iApplication As BExApplication, ByVal iAsk As Boolean) As Boolean
        Dim lPending As List(Of BExDataProvider) = iApplication.DataProviders.Cast(Of BExDataProvider).Where(Function(d) d.ChangeLog.PendingChange).ToList
        If lPending.Count = 0 Then Return True
        If Not iAsk Then Return False
        lPending.ForEach(AddressOf Transfer)
        Return True
    End Function

''' <summary>Carries out a planning command (CMD) on the data providers (all, or DATA_PROVIDER); False for any other command.</summary>
    Friend Shared Function Process(ByVal iApplication As BExApplication, ByVal iParameter As BExParameter) As Boolean
        Dim lDataProviders As List(Of BExDataProvider) = iApplication.DataProviders.Cast(Of BExDataProvider).ToList
        If iParameter.Exist("DATA_PROVIDER") AndAlso iParameter("DATA_PROVIDER") <> "" Then lDataProviders = lDataProviders.Where(Function(d) d.Name = iParameter("DATA_PROVIDER")).ToList
        Select Case iParameter("CMD").ToUpperInvariant
            Case "VALUE_CHECK"
                lDataProviders.ForEach(AddressOf Transfer)
            Case "SAVE_AREA"
                lDataProviders.ForEach(AddressOf Transfer)
                lDataProviders.ForEach(AddressOf Save)
            Case "RESET_AREA"
                For Each lDataProvider As BExDataProvider In lDataProviders
                    lDataProvider.ChangeLog.Clear()
                    PlanRows(lDataProvider).Clear()
                    If lDataProvider.Online Then lDataProvider.Request.ReadFacts()
                Next
            Case "RESET_CHANGES"
                lDataProviders.ForEach(Sub(d) d.ChangeLog.Clear())
                lDataProviders.ForEach(Sub(d) d.Invalidate())
            Case "REFRESH_AREA"
                lDataProviders.ForEach(Sub(d) d.Refresh())
            Case "SET_INPUT_MODE"
                lDataProviders.ForEach(Sub(d) d.Request.Properties.SetAllowInput(iParameter("ACTIVE") = "X"))
                lDataProviders.ForEach(Sub(d) d.Invalidate())
            Case "SET_STATUS"
                BExRequest.Backend("SET_STATUS", "PLAN_ID", iParameter("PLAN_ID"), "SESSION_ID", iParameter("SESSION_ID"), "AREA", iParameter("AREA"), "STATUS", iParameter("STATUS"))
            Case "EXECUTE_PLANNING_FUNCTION"
                ExecuteFunction(iApplication, iParameter("PLANNING_FUNCTION_NAME"), iParameter)
            Case "EXECUTE_PLANNING_SEQUENCE"
                For Each lStep As XmlElement In BExRequest.Backend("GET_PLANNING_SEQUENCE", "PLANNING_SEQUENCE_NAME", iParameter("PLANNING_SEQUENCE_NAME")).SelectNodes("STEP")
                    ExecuteFunction(iApplication, lStep.GetAttribute("FUNCTION"), iParameter)
                Next
            Case "NEW_LINES"
                lDataProviders.ForEach(Sub(d) AddNewLines(d, iParameter))
            Case Else
                Return False
        End Select
        Return True
    End Function

#Region "Plan rows"
    ''' <summary>
    ''' The characteristic values a data cell (1-based column and row tuple) stands for: its tuples'
    ''' keys and every characteristic that has one value in all the cell's facts; "KEYFIGURE" names
    ''' the key figure of its structure member.
    ''' </summary>
    Friend Shared Function Selection(ByVal iResult As BExResult, ByVal iColumn As Integer, ByVal iRow As Integer) As Dictionary(Of String, String)
        Dim lRequest As BExRequest = iResult.Request
        Dim lSelection As New Dictionary(Of String, String)
        Dim lFacts As IEnumerable(Of Integer) = Enumerable.Range(0, lRequest.Facts.Count).Where(Function(f) lRequest.PassesFilters(lRequest.Facts(f)))
        For Each lAxis In {Tuple.Create(iResult.RowDimensions, iResult.RowTuples, iRow), Tuple.Create(iResult.ColumnDimensions, iResult.ColumnTuples, iColumn)}
            If lAxis.Item3 < 1 OrElse lAxis.Item3 > lAxis.Item2.Count Then Continue For
            Dim lTuple As BExResult.BExTuple = lAxis.Item2(lAxis.Item3 - 1)
            lFacts = lFacts.Intersect(lTuple.Facts)
            For lIndex As Integer = 0 To lAxis.Item1.Count - 1
                If Not lAxis.Item1(lIndex).IsStructure AndAlso lTuple.Keys(lIndex) IsNot Nothing Then lSelection(lAxis.Item1(lIndex).InfoObject) = lTuple.Keys(lIndex)
            Next
        Next
        Dim lFactList As List(Of Integer) = lFacts.ToList
        For Each lColumn As KeyValuePair(Of String, Integer) In lRequest.FactColumns
            If lSelection.ContainsKey(lColumn.Key) OrElse lRequest.KeyFigure(lColumn.Key) IsNot Nothing Then Continue For
            Dim lValues As List(Of String) = lFactList.Select(Function(f) lRequest.Facts(f)(lColumn.Value)).Distinct.ToList
            If lValues.Count = 1 Then lSelection(lColumn.Key) = lValues(0)
        Next
        If iRow >= 1 AndAlso iColumn >= 1 AndAlso iRow <= iResult.RowTuples.Count AndAlso iColumn <= iResult.ColumnTuples.Count Then
            Dim lCell As BExCell = iResult.DataCells(iRow - 1, iColumn - 1).Cell
            If lCell IsNot Nothing Then
                For Each lMember As BExMember In {lCell.Member1, lCell.Member2}
                    If lMember IsNot Nothing AndAlso lMember.pKeyFigure <> "" Then lSelection("KEYFIGURE") = lMember.pKeyFigure
                Next
            End If
        End If
        Return lSelection
    End Function

    ''' <summary>Adds a fact row with a key figure's change on the selection's characteristic values (other key figures 0).</summary>
    Private Shared Sub AddPlanRow(ByVal iDataProvider As BExDataProvider, ByVal iSelection As Dictionary(Of String, String), ByVal iKeyFigure As String, ByVal iDelta As Double)
        Dim lRequest As BExRequest = iDataProvider.Request
        Dim lRow(lRequest.FactColumns.Count - 1) As String
        For Each lColumn As KeyValuePair(Of String, Integer) In lRequest.FactColumns
            Dim lValue As String = Nothing
            If Not iSelection.TryGetValue(lColumn.Key, lValue) Then lValue = If(lRequest.KeyFigure(lColumn.Key) Is Nothing, "", "0")
            lRow(lColumn.Value) = lValue
        Next
        lRow(lRequest.FactColumns(iKeyFigure)) = iDelta.ToString("R", Globalization.CultureInfo.InvariantCulture)
        PlanRows(iDataProvider).Add(lRow)
        lRequest.Facts.Add(lRow)
    End Sub

    ''' <summary>Turns the values typed into a data provider's input-ready cells into plan rows.</summary>
    Private Shared Sub Transfer(ByVal iDataProvider As BExDataProvider)
        Dim lResult As BExResult = iDataProvider.Result
        For Each lChange As BExChangeLog.Change In iDataProvider.ChangeLog.Changes
            Dim lSelection As Dictionary(Of String, String) = Selection(lResult, lChange.Column, lChange.Row)
            If Not lSelection.ContainsKey("KEYFIGURE") Then Continue For
            Dim lOld As Double = If(lResult.DataCells(lChange.Row - 1, lChange.Column - 1).Value, 0)
            AddPlanRow(iDataProvider, lSelection, lSelection("KEYFIGURE"), CDbl(lChange.Value) - lOld)
        Next
        iDataProvider.ChangeLog.Clear()
        ' Then the new lines typed into the items, once an interaction (the add-in resets NewLinesAsked).
        If Not iDataProvider.ChangeLog.NewLinesAsked Then
            iDataProvider.ChangeLog.NewLinesAsked = True
            Dim lItem As BExItem = iDataProvider.Application.Items.Cast(Of BExItem).FirstOrDefault(Function(i) i.DataProvider Is iDataProvider)
            If lItem IsNot Nothing Then lItem.ProcessNewLine()
        End If
        iDataProvider.Invalidate()
    End Sub

    ''' <summary>
    ''' Adds the new planning lines that the items handed over: per key figure cell n its NEW_VALUE n and the
    ''' line's values as key (#K_&lt;InfoObject&gt; n; a structure's: the member) or text (#T_&lt;InfoObject&gt; n),
    ''' on the characteristic values all the facts share.
    ''' </summary>
    Private Shared Sub AddNewLines(ByVal iDataProvider As BExDataProvider, ByVal iLines As BExParameter)
        For Each lEntry As DictionaryEntry In iLines.ItemList("NEW_VALUE")
            Dim lLine As Dictionary(Of String, String) = Selection(iDataProvider.Result, 0, 0)
            Dim lKeyFigure As String = Nothing
            For Each lDimension As BExDimension In iDataProvider.Request.Dimensions
                Dim lValue As String = CStr(If(If(iLines.ItemList("#K_" & lDimension.InfoObject)(lEntry.Key), iLines.ItemList("#T_" & lDimension.InfoObject)(lEntry.Key)), "")).TrimStart("'"c)
                If lDimension.IsStructure AndAlso lDimension.Members(lValue) IsNot Nothing Then
                    lKeyFigure = lDimension.Members(lValue).pKeyFigure
                ElseIf lValue <> "" Then
                    lDimension.CharacteristicMembers.ResolveKey(lValue, lValue)
                    lLine(lDimension.InfoObject) = lValue
                End If
            Next
            If lKeyFigure IsNot Nothing Then AddPlanRow(iDataProvider, lLine, lKeyFigure, BExCondition.Number(CStr(lEntry.Value)))
        Next
        iDataProvider.Invalidate()
    End Sub

    ''' <summary>Writes the plan rows through RSFEC_DATA_WRITE, one table row per field (INFOCUBE, RECORD, FIELDNM, VALUE).</summary>
    Private Shared Sub Save(ByVal iDataProvider As BExDataProvider)
        Dim lRows As List(Of String()) = PlanRows(iDataProvider)
        If lRows.Count = 0 Then Return
        Dim lTable As New RSFEC.RSFECTable
        For lRecord As Integer = 0 To lRows.Count - 1
            For Each lColumn As KeyValuePair(Of String, Integer) In iDataProvider.Request.FactColumns
                lTable.Add(New With {.INFOCUBE = iDataProvider.InfoCube, .RECORD = lRecord + 1, .FIELDNM = lColumn.Key, .VALUE = lRows(lRecord)(lColumn.Value)})
            Next
        Next
        Dim lSubrc As Integer
        CommunicationFactory.RSFEC.RSFEC_DATA_WRITE(lSubrc, lTable)
        If lSubrc <> 0 Then
            iDataProvider.Application.Messages.AddRenderMessage("The plan data of " & iDataProvider.Name & " could not be saved", BExMessage.MessageType.Error_, "BExPlanning", "", "", False, "", "", "", "")
            Return
        End If
        lRows.Clear()
        iDataProvider.Request.ReadFacts()
    End Sub
#End Region

    ''' <summary>
    ''' Runs a planning function of the backend (GET_PLANNING_FUNCTION) on the selection of the data
    ''' provider DATA_PROVIDER_FILTER (else every data provider of its InfoProvider): REVALUATE adds
    ''' to each fact row's key figure the percentage that its variable (VAR_NAME / VAR_VALUE of one index) gives.
    ''' With PROCESS_CHANGED_DATA the typed values are transferred first.
    ''' </summary>
    Private Shared Sub ExecuteFunction(ByVal iApplication As BExApplication, ByVal iName As String, ByVal iParameter As BExParameter)
        Dim lFunction As XmlElement = BExRequest.Backend("GET_PLANNING_FUNCTION", "PLANNING_FUNCTION_NAME", iName)
        Dim lVariables As New Dictionary(Of String, String)
        For Each lName As DictionaryEntry In iParameter.ItemList("VAR_NAME")
            lVariables(CStr(lName.Value)) = CStr(iParameter.ItemList("VAR_VALUE")(lName.Key))
        Next
        Dim lPercent As Double = BExCondition.Number(If(lVariables.ContainsKey(lFunction.GetAttribute("VARIABLE")), lVariables(lFunction.GetAttribute("VARIABLE")), lFunction.GetAttribute("DEFAULT")))
        For Each lDataProvider As BExDataProvider In iApplication.DataProviders
            If If(iParameter("DATA_PROVIDER_FILTER") <> "", lDataProvider.Name <> iParameter("DATA_PROVIDER_FILTER"), lDataProvider.InfoCube <> lFunction.GetAttribute("INFOCUBE")) Then Continue For
            If iParameter("PROCESS_CHANGED_DATA") = "X" Then Transfer(lDataProvider)
            Dim lRequest As BExRequest = lDataProvider.Request
            Dim lKeyFigure As String = lFunction.GetAttribute("KEYFIGURE")
            If Not lRequest.FactColumns.ContainsKey(lKeyFigure) Then Continue For
            For Each lFact As String() In lRequest.Facts.Where(Function(f) lRequest.PassesFilters(f)).ToList
                Dim lSelection As Dictionary(Of String, String) = lRequest.FactColumns.Where(Function(c) lRequest.KeyFigure(c.Key) Is Nothing).ToDictionary(Function(c) c.Key, Function(c) lFact(c.Value))
                AddPlanRow(lDataProvider, lSelection, lKeyFigure, BExCondition.Number(lFact(lRequest.FactColumns(lKeyFigure))) * lPercent / 100)
            Next
            lDataProvider.Invalidate()
        Next
    End Sub

End Class
