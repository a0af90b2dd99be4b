Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.analyzer.api.variables

''' <summary>
''' Conditions, exceptions, variables, currency translation, jump targets and planning, checked against
''' values worked out by hand from stubs/bwserver/data/olap (ZSALES.facts.txt, currency.xml, planning.xml,
''' the queries ZSALES_Q10, ZSALES_Q11 and ZSALES_PLAN). Revenue 2024 by country: CA 895, DE 1670, FR 1290,
''' IT 965, US 2010 (overall 6830); 2023: CA 810, DE 1500, FR 1150, IT 840, US 1850 (overall 6150);
''' cost 2024: CA 537, DE 1002, FR 774, IT 579, US 1206.
''' </summary>
Public Class RulesTests
    Implements IDisposable

    ''' <summary>An application that keeps the jump it is asked for (the add-in opens the receiver).</summary>
    Private Class JumpingApplication
        Inherits BExApplication
        ''' <summary>
        ''' Nothing until Jump is called; afterwards the receiver context of the latest jump, whose
        ''' COMPID and PARAM_VALUE the jump test reads to open the receiver itself.
        ''' </summary>
        Public Context As BExDeSer_RriContext
        Public Sub New()
            MyBase.New(True)
        End Sub
        ''' <summary>
        ''' Records the context instead of acting on it, so the test opens the receiver's data
        ''' provider itself through Open.
        ''' </summary>
        Public Overrides Sub Jump(ByVal iReceiverType As BExReciever.BExType, ByVal iReceiverContext As BExDeSer_RriContext)
            Context = iReceiverContext
        End Sub
    End Class

    ''' <summary>
    ''' Replaced by a new instance in the workbook and planning tests; Process and Open always act
    ''' on whichever instance is current, and all of them share the logon made in the constructor.
    ''' </summary>
    Private pApplication As JumpingApplication

    Public Sub New()
        ' A store directory unique to this test instance, since a GUID in N form is a 32-character
        ' string with no hyphens; a plan saved or a status written by one test is not read by
        ' another.
        Environment.SetEnvironmentVariable("BWSERVER_STORE", IO.Path.Combine(IO.Path.GetTempPath, "bwserver-test-" & Guid.NewGuid.ToString("N")))
        ' The test fails during construction, before its body runs, if this logon does not
        ' succeed.
        Assert.True(CommunicationFactory.LogOnFromVBA(False, "DEMO", "welcome", "BWD", "localhost", 0, "001", "EN", "", ""))
        pApplication = New JumpingApplication
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit builds a new instance for each test, so every test runs between its own logon and
        ' this logoff.
        CommunicationFactory.LogOff()
    End Sub

    ''' <summary>
    ''' Pairs the arguments as name, then value. The loop stops at Length - 2, so an odd trailing
    ''' argument is dropped and no arguments send an empty parameter; ("CMD", "VALUE_CHECK") adds
    ''' the single entry CMD = VALUE_CHECK.
    ''' </summary>
    Private Sub Process(ByVal ParamArray iNamesAndValues() As String)
        Dim lParameter As New BExParameter
        For lIndex As Integer = 0 To iNamesAndValues.Length - 2 Step 2
            lParameter.Add(iNamesAndValues(lIndex), iNamesAndValues(lIndex + 1))
        Next
        pApplication.Process(lParameter)
    End Sub

    ''' <summary>
    ''' The variables are submitted right after the provider is set, and the tests read 2024 figures
    ''' straight after Open, so the year variable goes in with its preset value. Another name, such
    ''' as DP_2, keeps DP_1 open beside it.
    ''' </summary>
    Private Function Open(ByVal iQuery As String, Optional ByVal iName As String = "DP_1") As BExDataProvider
        Process("CMD", "SET_DATA_PROVIDER", "DATA_PROVIDER", iName, "QUERY", iQuery)
        pApplication.VariableContainer.SubmitVariables(False, False)
        Return pApplication.DataProviders(iName)
    End Function

    ''' <summary>
    ''' The coordinates are the row keys or texts followed by the column text, with three of them
    ''' for the planning query (country, product, key figure). A country hidden by a condition gives
    ''' the string "#NV"; a shown value comes back as a Double.
    ''' </summary>
    Private Shared Function Value(ByVal iDataProvider As BExDataProvider, ByVal ParamArray iCoordinates() As String) As Object
        Return iDataProvider.Result.Grid.GetData(iCoordinates)
    End Function

    <Fact>
    Public Sub Conditions_TopNThresholdAndSwitching()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q10")
        Dim lTop3 As BExCondition = lDataProvider.Request.Conditions("TOP3")
        ' TOP3 is already active and static when the query opens, before any call is made on it.
        Assert.Equal(BExCondition.BExConditionState.Active, lTop3.Active)
        Assert.True(lTop3.Static)
        ' The top three by 2024 revenue are US 2010, DE 1670 and FR 1290, so IT 965 and CA 895
        ' drop out.
        Assert.Equal(2010.0, Value(lDataProvider, "US", "Revenue"))
        Assert.Equal(1290.0, Value(lDataProvider, "FR", "Revenue"))
        Assert.Equal("#NV", Value(lDataProvider, "IT", "Revenue"))
        Assert.Equal("#NV", Value(lDataProvider, "CA", "Revenue"))
        ' 6830 is the sum of all five countries, so the overall result is not recomputed from the
        ' three rows left.
        Assert.Equal(6830.0, Value(lDataProvider, "Overall Result", "Revenue"))

        lTop3.SetActive(False)
        ' Once TOP3 is switched off, the fifth-ranked CA is back with 895, and no Refresh is
        ' needed.
        Assert.Equal(895.0, Value(lDataProvider, "CA", "Revenue"))

        ' A condition made as the condition dialog makes it: cost below 800 keeps CA, FR and IT.
        Dim lCondition As BExCondition = lDataProvider.Request.Conditions.AddNew
        Dim lCost As BExMember = lDataProvider.Request.Dimensions("1STRUC").Members("COST")
        ' Against the 2024 costs, CA 537, FR 774 and IT 579 are below 800; DE 1002 and US 1206 are
        ' not.
        lCondition.Factors.NewFactor(lCost, Nothing, BExFactor.BExFactorOperator.cCOLT, BExFactor.BExFactorSign.EQ, "800", "", "", "")
        ' The condition is sent to the server before it is switched on.
        lCondition.UpdateToServer()
        lCondition.SetActive(True)
        Assert.Equal(774.0, Value(lDataProvider, "FR", "Cost"))
        Assert.Equal(579.0, Value(lDataProvider, "IT", "Cost"))
        Assert.Equal("#NV", Value(lDataProvider, "DE", "Cost"))
        ' The single factor is changed in place and pushed with UpdateToServer. At 600 only CA 537
        ' and IT 579 remain, so FR 774 drops out.
        lCondition.Factors.Cast(Of BExFactor).Single.Low = "600"
        lCondition.UpdateToServer()
        Assert.Equal("#NV", Value(lDataProvider, "FR", "Cost"))

        ' Assigned to a characteristic that is not drilled down, the condition does not apply.
        lCondition.Characteristics.DeleteAll()
        ' ZPRODUCT is not in the drilldown, so the condition stops filtering. DE returns with cost
        ' 1002, and the state becomes DoesNotApply instead of Active.
        lCondition.Characteristics.NewCharacteristic("ZPRODUCT")
        lCondition.UpdateToServer()
        Assert.Equal(1002.0, Value(lDataProvider, "DE", "Cost"))
        Assert.Equal(BExCondition.BExConditionState.DoesNotApply, lCondition.Active)
    End Sub

    <Fact>
    Public Sub Exceptions_GiveAlertLevelsByThreshold()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q10")
        ' TOP3 is switched off first, so that CA, which it would hide, has a row that can carry a
        ' style.
        lDataProvider.Request.Conditions("TOP3").SetActive(False)
        ' US at 2010 gets good level 1, CA at 895 gets bad level 9, and DE at 1670 gets no
        ' exception style; no cell of the Cost column gets one either.
        Assert.Equal("SAPBEXexcGood1", StyleOf(lDataProvider, "US", "Revenue"))
        Assert.Equal("SAPBEXexcBad9", StyleOf(lDataProvider, "CA", "Revenue"))
        Assert.DoesNotContain("SAPBEXexc", StyleOf(lDataProvider, "DE", "Revenue"))
        Assert.DoesNotContain("SAPBEXexc", StyleOf(lDataProvider, "CA", "Cost"))

        ' Changed as the exception dialog does: only results, and switched off.
        Dim lException As BExException = lDataProvider.Request.Exceptions("REVENUE_ALERT")
        ' Limited to results, the exception leaves the US data cell unstyled and puts good level 1
        ' on the overall result of 6830.
        lException.ApplyToResultsOnly = True
        lException.UpdateToServer()
        Assert.DoesNotContain("SAPBEXexc", StyleOf(lDataProvider, "US", "Revenue"))
        Assert.Equal("SAPBEXexcGood1", StyleOf(lDataProvider, "Overall Result", "Revenue"))
        ' SetActive takes effect without another UpdateToServer, and the overall result loses its
        ' style at once.
        lException.SetActive(False)
        Assert.DoesNotContain("SAPBEXexc", StyleOf(lDataProvider, "Overall Result", "Revenue"))
    End Sub

    ''' <summary>The style of the data cell headed by a row and a column key or text.</summary>
    Private Shared Function StyleOf(ByVal iDataProvider As BExDataProvider, ByVal iRow As String, ByVal iColumn As String) As String
        ' Scans every cell. A cell matches if it is a data cell, its column member text equals
        ' iColumn, and any header cell left of FirstDataCell.X in its row holds iRow. The first
        ' match in row order wins, and Nothing is returned when no cell matches.
        Dim lGrid As BExGrid = iDataProvider.Result.Grid
        For lY As Integer = 0 To lGrid.Rows - 1
            For lX As Integer = 0 To lGrid.Columns - 1
                If lGrid.CellType(New Point(lX, lY)) = BExGrid.BExCellType.DATACELL AndAlso lGrid.Cell(New Point(lX, lY)).Member1.Text = iColumn AndAlso _
                   Enumerable.Range(0, lGrid.FirstDataCell.X).Any(Function(x) lGrid.CellValue(New Point(x, lY)) = iRow) Then
                    ' The SubSet from (lX, lY) to (lX, lY) covers one cell but can hold several
                    ' formats. Their styles are joined with commas, so DoesNotContain checks that
                    ' none of them is an exception style.
                    Return String.Join(",", iDataProvider.Result.Formats.SubSet(lX, lY, lX, lY).Select(Function(f) f.Style))
                End If
            Next
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub Variables_EnteredValuesFilterTheQuery()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q10")
        lDataProvider.Request.Conditions("TOP3").SetActive(False)
        Dim lVariables As BExVariables = pApplication.VariableContainer
        ' Right after Open, the container reports its variables as possible, necessary and already
        ' submitted, and the overall result is the 2024 total of 6830.
        Assert.True(lVariables.Possible AndAlso lVariables.Neccessary AndAlso lVariables.Submitted)
        Assert.Equal("Calendar Year", CType(lVariables.SingleVariables("ZV_YEAR"), BExVariable).Text)
        Assert.Equal(6830.0, Value(lDataProvider, "Overall Result", "Revenue"))

        ' The table has columns for name, sign, option, low and high; the one row "I EQ 2023"
        ' selects the year 2023.
        Dim lTable As New DataTable
        For Each lColumn As String In {"VNAM", "SIGN", "OPT", "LOW", "HIGH"}
            lTable.Columns.Add(lColumn)
        Next
        lTable.Rows.Add("ZV_YEAR", "I", "EQ", "2023", "")
        ' SetVariables submits at once, without a Refresh: the overall result becomes the 2023
        ' total of 6150, and US becomes 1850.
        pApplication.SetVariables(lTable)
        Assert.True(lVariables.Submitted)
        Assert.Equal(6150.0, Value(lDataProvider, "Overall Result", "Revenue"))
        Assert.Equal(1850.0, Value(lDataProvider, "US", "Revenue"))

        ' A mandatory variable without a value is not submitted.
        lTable.Rows(0)("LOW") = ""
        ' The same table with an empty LOW leaves Submitted False.
        pApplication.SetVariables(lTable)
        Assert.False(lVariables.Submitted)
    End Sub

    <Fact>
    Public Sub Workbook_KeepsConditionsAndVariableValues()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q10")
        lDataProvider.Request.Conditions("TOP3").SetActive(False)
        Dim lCondition As BExCondition = lDataProvider.Request.Conditions.AddNew
        ' Cost below 800 again, but this time the condition is switched on without UpdateToServer.
        lCondition.Factors.NewFactor(lDataProvider.Request.Dimensions("1STRUC").Members("COST"), Nothing, BExFactor.BExFactorOperator.cCOLT, BExFactor.BExFactorSign.EQ, "800", "", "", "")
        lCondition.SetActive(True)
        Dim lTable As New DataTable
        ' Only VNAM and LOW: SetVariables also accepts the table without the sign and option
        ' columns.
        For Each lColumn As String In {"VNAM", "LOW"}
            lTable.Columns.Add(lColumn)
        Next
        lTable.Rows.Add("ZV_YEAR", "2023")
        pApplication.SetVariables(lTable)
        ' The page is taken after both the condition and the variable value are set; everything
        ' checked after reopening has to come back from this page.
        Dim lPage As BExDeSer_Page = pApplication.Serialize(True, False, False, Nothing)

        ' Reopened: 2023 cost below 800 keeps CA 486, FR 690 and IT 504.
        pApplication = New JumpingApplication
        ' The new application is rebuilt from the page alone. Its provider is refreshed, and the
        ' variables are submitted, before any value is read.
        pApplication.CreateFromDeSer(lPage)
        lDataProvider = pApplication.DataProviders("DP_1")
        lDataProvider.Refresh()
        pApplication.VariableContainer.SubmitVariables(False, False)
        ' TOP3 stays Inactive, as it was when saved, instead of Active as the query starts.
        Assert.Equal(BExCondition.BExConditionState.Inactive, lDataProvider.Request.Conditions("TOP3").Active)
        Assert.Equal(486.0, Value(lDataProvider, "CA", "Cost"))
        ' DE's 2023 cost is 800 or more, so its hidden row shows that both the year and the added
        ' condition came back.
        Assert.Equal("#NV", Value(lDataProvider, "DE", "Cost"))
    End Sub

    <Fact>
    Public Sub CurrencyTranslation_ConvertsByTheRate()
        ' The currency list holds USD, and GBP offers a single translation type, M.
        Assert.Contains("USD", BExCurrencyTranslation.Currencies.Select(Function(c) c.Name))
        Assert.Equal({"M"}, BExCurrencyTranslation.Translations("GBP").Select(Function(t) t.Name))
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q10")
        ' The translation to USD with type M is followed by a Refresh before any value is read.
        lDataProvider.Request.Properties.SetCurrencyTranslation("USD", "M", False, False)
        lDataProvider.Refresh()
        ' Both figures are 1.1 times the untranslated ones: 2010 × 1.1 = 2211 and 6830 × 1.1 =
        ' 7513. One rate therefore covers the country and the total; both are compared to six
        ' decimals.
        Assert.Equal(2211.0, CDbl(Value(lDataProvider, "US", "Revenue")), 6)
        Assert.Equal(7513.0, CDbl(Value(lDataProvider, "Overall Result", "Revenue")), 6)
        ' With the last argument True, the Refresh brings back the untranslated 2010.
        lDataProvider.Request.Properties.SetCurrencyTranslation("USD", "M", False, True)
        lDataProvider.Refresh()
        Assert.Equal(2010.0, Value(lDataProvider, "US", "Revenue"))
    End Sub

    <Fact>
    Public Sub Jump_OpensTheReceiverWithTheSendersSelection()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q10")
        ' Single requires the query to have exactly one receiver.
        Dim lReceiver As BExReciever = lDataProvider.Request.RecieverList.Cast(Of BExReciever).Single
        Dim lGrid As BExGrid = lDataProvider.Result.Grid
        ' The row whose first header cell is "US"; Single also fails if there are two.
        Dim lRow As Integer = Enumerable.Range(0, lGrid.Rows).Single(Function(y) lGrid.CellValue(New Point(0, y)) = "US")
        ' Jumps from the first data cell of the US row, handing over that cell's row and column
        ' headers and ZCOUNTRY; the overridden Jump only records the context.
        lReceiver.Jump(lGrid.CellRow(lGrid.FirstDataCell.X, lRow), lGrid.CellColumn(lGrid.FirstDataCell.X, lRow), "ZCOUNTRY")
        Assert.Equal("ZSALES_Q11", pApplication.Context.COMPID)

        ' As the add-in's OpenQuery does with the context: a data provider with the receiver query.
        Dim lReceiverProvider As BExDataProvider = Open(pApplication.Context.COMPID, "DP_2")
        ' PARAM_VALUE carries the sender's selection into the receiver query before the Refresh.
        lReceiverProvider.AssignQuery(pApplication.Context.COMPID, "", pApplication.Context.PARAM_VALUE, "")
        lReceiverProvider.Refresh()
        pApplication.VariableContainer.SubmitVariables(False, False)
        ' P100 shows 1300 and the overall result is 2010, the 2024 US revenue, so the receiver is
        ' restricted to US.
        Assert.Equal(1300.0, Value(lReceiverProvider, "P100", "Revenue"))
        Assert.Equal(2010.0, Value(lReceiverProvider, "Overall Result", "Revenue"))
    End Sub

    <Fact>
    Public Sub Planning_TransferSaveResetAndReadBack()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_PLAN")
        Dim lGrid As BExGrid = lDataProvider.Result.Grid
        ' SetData returns the value it stored, and the value waits in the change log as a pending
        ' change.
        Assert.Equal(1500.0, lGrid.SetData(1500, New String() {"DE", "P100", "Revenue"}))
        Assert.True(lDataProvider.ChangeLog.PendingChange)
        ' VALUE_CHECK moves the pending change into the plan buffer: nothing is pending, the
        ' buffer holds data, and the new value reads back.
        Process("CMD", "VALUE_CHECK")
        Assert.False(lDataProvider.ChangeLog.PendingChange)
        Assert.True(pApplication.BufferContainsData)
        Assert.Equal(1500.0, Value(lDataProvider, "DE", "P100", "Revenue"))
        ' 7230 is 400 above 6830, which is the step from 1100 to 1500 in DE P100.
        Assert.Equal(7230.0, Value(lDataProvider, "Overall Result", "Revenue"))

        ' RESET_AREA discards the buffer, and DE P100 falls back to its stored 1100.
        Process("CMD", "RESET_AREA")
        Assert.False(pApplication.BufferContainsData)
        Assert.Equal(1100.0, Value(lDataProvider, "DE", "P100", "Revenue"))

        lDataProvider.Result.Grid.SetData(1500, New String() {"DE", "P100", "Revenue"})
        ' Saved without a VALUE_CHECK first. The buffer still ends up empty, and a fresh
        ' application reading the same store finds 1500.
        Process("CMD", "SAVE_AREA")
        Assert.False(pApplication.BufferContainsData)
        pApplication = New JumpingApplication
        Assert.Equal(1500.0, Value(Open("ZSALES_PLAN"), "DE", "P100", "Revenue"))
    End Sub

    <Fact>
    Public Sub PlanningCommands_FunctionSequenceAndStatus()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_PLAN")
        ' ZPF_REVALUE with ZV_PERCENT 20, applied to DP_1: 1100 × 1.2 = 1320.
        Process("CMD", "EXECUTE_PLANNING_FUNCTION", "PLANNING_FUNCTION_NAME", "ZPF_REVALUE", "DATA_PROVIDER_FILTER", "DP_1", "VAR_NAME", "ZV_PERCENT", "VAR_VALUE", "20")
        Assert.Equal(1320.0, CDbl(Value(lDataProvider, "DE", "P100", "Revenue")), 6)
        ' The sequence then raises 1320 by a tenth to 1452, compared to six decimals.
        Process("CMD", "EXECUTE_PLANNING_SEQUENCE", "PLANNING_SEQUENCE_NAME", "ZPS_PLAN")
        Assert.Equal(1452.0, CDbl(Value(lDataProvider, "DE", "P100", "Revenue")), 6)

        ' SET_STATUS writes planstatus.txt into the store set in the constructor, as one
        ' tab-separated line of plan, session, area and status.
        Process("CMD", "SET_STATUS", "PLAN_ID", "PLAN2025", "SESSION_ID", "S1", "AREA", "SALES", "STATUS", "RELEASED")
        Dim lStatus As String = IO.File.ReadAllText(IO.Path.Combine(Environment.GetEnvironmentVariable("BWSERVER_STORE"), "planstatus.txt"))
        Assert.StartsWith("PLAN2025" & vbTab & "S1" & vbTab & "SALES" & vbTab & "RELEASED", lStatus)
    End Sub

End Class
