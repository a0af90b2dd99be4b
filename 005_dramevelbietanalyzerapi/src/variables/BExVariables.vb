Imports System.Xml

Namespace variables

    ''' <summary>
    ''' The variables of a workbook: every VARIABLE that the query definitions of its data providers
    ''' declare, once per name, with the values entered for it. Submitted tells whether the current
    ''' values were handed over; until then a data provider with variables shows no result. The values
    ''' act as filters on the variable's characteristic (VariableRestrictions) in the queries that
    ''' declare the variable; a jump (RRI) value "IOBJNM=KEY;..." of a request fills them as well.
    ''' </summary>
    Public Class BExVariables
        Implements IEnumerable

        Public Enum BExParentType
            None = 0
        End Enum

        ''' <summary>ENTERED: the values are submitted at once; eInput: they wait for the next submit.</summary>
        Public Enum BExStateMode
            ENTERED = 0
            eInput = 1
        End Enum

        Private pApplication As BExApplication
        Private pVariables As New Specialized.OrderedDictionary
        Private pStoredValues As New Dictionary(Of String, List(Of BExFilters.BExSelectOptionLine))
        Private pSubmitted As Boolean = True

        Friend Sub New(ByVal iApplication As BExApplication)
            pApplication = iApplication
        End Sub

        ''' <summary>A select-option line from its backend codes: sign I/E, option EQ, BT, NE, GT, GE, LT, LE, CP.</summary>
        Friend Shared Function NewLine(ByVal iSign As String, ByVal iOption As String, ByVal iLow As String, ByVal iHigh As String) As BExFilters.BExSelectOptionLine
            Return BExFilters.NewLine(If(iSign = "E", BExFilters.BExSign.SignE, BExFilters.BExSign.SignI), _
                CType([Enum].Parse(GetType(BExFilters.BExOperator), "Op" & If(iOption = "", "EQ", iOption), True), BExFilters.BExOperator), iLow, If(iHigh, ""))
        End Function

        ''' <summary>The jump (RRI) selection a request was opened with: IOBJNM -> key.</summary>
        Private Shared Function JumpSelection(ByVal iRequest As BExRequest) As Dictionary(Of String, String)
            Dim lSelection As New Dictionary(Of String, String)
            For Each lPair As String In If(iRequest.pVariableValue, "").Split(";"c)
                Dim lPosition As Integer = lPair.IndexOf("="c)
                If lPosition > 0 Then lSelection(lPair.Substring(0, lPosition)) = lPair.Substring(lPosition + 1)
            Next
            Return lSelection
        End Function

        ''' <summary>Brings the list in line with the variables the data providers' queries declare now.</summary>
        Private Sub Sync()
            Dim lDeclared As New Specialized.OrderedDictionary
            For Each lDataProvider As BExDataProvider In pApplication.DataProviders
                If lDataProvider.Request.Definition Is Nothing Then Continue For
                For Each lElement As XmlElement In lDataProvider.Request.Definition.SelectNodes("VARIABLE")
                    Dim lName As String = lElement.GetAttribute("VNAM")
                    If lDeclared.Contains(lName) Then Continue For
                    Dim lVariable As BExVariable = CType(pVariables(lName), BExVariable)
                    If lVariable Is Nothing Then
                        lVariable = New BExVariable(lElement)
                        Dim lKey As String = Nothing
                        If pStoredValues.ContainsKey(lName) Then
                            lVariable.Values = pStoredValues(lName)
                        ElseIf JumpSelection(lDataProvider.Request).TryGetValue(lVariable.InfoObject, lKey) Then
                            lVariable.Values = New List(Of BExFilters.BExSelectOptionLine) From {NewLine("I", "EQ", lKey, "")}
                        End If
                        pSubmitted = False
                    End If
                    lDeclared.Add(lName, lVariable)
                Next
            Next
            pVariables = lDeclared
        End Sub

        ''' <summary>
        ''' The lines that the variables of iRequest's query (or, without a request, all variables) put
        ''' on a characteristic; a jump (RRI) selection of the request on it wins over them.
        ''' </summary>
        Friend Function VariableRestrictions(ByVal iInfoObject As String, Optional ByVal iRequest As BExRequest = Nothing) As List(Of BExFilters.BExSelectOptionLine)
            Dim lLines As New List(Of BExFilters.BExSelectOptionLine)
            Dim lKey As String = Nothing
            If iRequest IsNot Nothing AndAlso JumpSelection(iRequest).TryGetValue(iInfoObject, lKey) Then
                lLines.Add(NewLine("I", "EQ", lKey, ""))
            ElseIf iRequest Is Nothing Then
                For Each lVariable As BExVariable In pVariables.Values
                    If lVariable.InfoObject = iInfoObject Then lLines.AddRange(lVariable.Values)
                Next
            ElseIf iRequest.Definition IsNot Nothing Then
                For Each lElement As XmlElement In iRequest.Definition.SelectNodes("VARIABLE[@IOBJNM='" & iInfoObject & "']")
                    Dim lVariable As BExVariable = CType(pVariables(lElement.GetAttribute("VNAM")), BExVariable)
                    lLines.AddRange(If(lVariable, New BExVariable(lElement)).Values)
                Next
            End If
            Return lLines
        End Function

        Public ReadOnly Property Submitted As Boolean
            Get
                Sync()
                Return pSubmitted
            End Get
        End Property

        ''' <summary>Whether the workbook's queries have variables at all.</summary>
        Public ReadOnly Property Possible As Boolean
            Get
                Sync()
                Return pVariables.Count > 0
            End Get
        End Property

        ''' <summary>Whether a variable needs a value (ENTRY="M").</summary>
        Public ReadOnly Property Neccessary As Boolean
            Get
                Sync()
                Return pVariables.Values.Cast(Of BExVariable).Any(Function(v) v.Mandatory)
            End Get
        End Property

        ''' <summary>The variables by name (DictionaryEntry: name, BExVariable).</summary>
        Public ReadOnly Property SingleVariables As IDictionary
            Get
                Sync()
                Return pVariables
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Sync()
            Return pVariables.Values.GetEnumerator
        End Function

        ''' <summary>
        ''' Hands the current values over (iDefaults: the default values first). A mandatory variable
        ''' without a value leaves the variables unsubmitted and adds a message. Unless iKeepResults,
        ''' every data provider computes its result again.
        ''' </summary>
        Public Sub SubmitVariables(ByVal iDefaults As Boolean, ByVal iKeepResults As Boolean)
            Sync()
            pSubmitted = True
            For Each lVariable As BExVariable In pVariables.Values
                If iDefaults Then lVariable.Values = New List(Of BExFilters.BExSelectOptionLine)(lVariable.Defaults)
                If lVariable.Mandatory AndAlso lVariable.Values.Count = 0 Then
                    pSubmitted = False
                    pApplication.Messages.AddRenderMessage("Enter a value for variable " & lVariable.Text & " (" & lVariable.Name & ")", BExMessage.MessageType.Error_, "BExVariables", "", "", False, lVariable.Name, "", "", "")
                End If
            Next
            If pSubmitted AndAlso Not iKeepResults Then
                For Each lDataProvider As BExDataProvider In pApplication.DataProviders
                    lDataProvider.Invalidate()
                Next
            End If
        End Sub

        ''' <summary>
        ''' Sets values from a variable table (columns VNAM, SIGN, OPT, LOW, HIGH, ...): each variable
        ''' named in it gets its rows as values; with iDataProvider only the variables of that data
        ''' provider's query. ENTERED submits them.
        ''' </summary>
        Friend Sub SetVariables(ByVal iTable As DataTable, ByVal iMode As BExStateMode, ByVal iDataProvider As String)
            Sync()
            Dim lField As Func(Of DataRow, String, String) = Function(r, c) If(iTable.Columns.Contains(c) AndAlso Not IsDBNull(r(c)), CStr(r(c)), "")
            Dim lValues As New Dictionary(Of String, List(Of BExFilters.BExSelectOptionLine))
            For Each lRow As DataRow In iTable.Rows
                Dim lName As String = lField(lRow, "VNAM")
                If Not lValues.ContainsKey(lName) Then lValues(lName) = New List(Of BExFilters.BExSelectOptionLine)
                Dim lHigh As String = lField(lRow, "HIGH")
                If lField(lRow, "LOW") <> "" OrElse lHigh <> "" Then
                    lValues(lName).Add(NewLine(lField(lRow, "SIGN"), If(lField(lRow, "OPT") = "" AndAlso lHigh <> "", "BT", lField(lRow, "OPT")), lField(lRow, "LOW"), lHigh))
                End If
            Next
            Dim lDefinition As XmlElement = Nothing
            If Not String.IsNullOrEmpty(iDataProvider) Then lDefinition = pApplication.DataProviders(iDataProvider).Request.Definition
            For Each lName As String In lValues.Keys
                If lDefinition IsNot Nothing AndAlso lDefinition.SelectSingleNode("VARIABLE[@VNAM='" & lName & "']") Is Nothing Then Continue For
                If pVariables.Contains(lName) Then
                    CType(pVariables(lName), BExVariable).Values = lValues(lName)
                Else
                    pStoredValues(lName) = lValues(lName)
                End If
            Next
            pSubmitted = False
            If iMode = BExStateMode.ENTERED Then SubmitVariables(False, False)
        End Sub

        ''' <summary>The variables with their values, as the workbook keeps them.</summary>
        Friend Function Serialize() As BExDeSer_VariableContainer
            Sync()
            Dim lContainer As New BExDeSer_VariableContainer
            Dim lDefinitions As New List(Of BExDeSer_VariableDefinition)
            Dim lValues As New List(Of BExDeSer_VariableValues)
            For Each lVariable As BExVariable In pVariables.Values
                lDefinitions.Add(New BExDeSer_VariableDefinition With {.VNAM = lVariable.Name, .VTXT = lVariable.Text, .IOBJNM = lVariable.InfoObject})
                For Each lLine As BExFilters.BExSelectOptionLine In lVariable.Values
                    lValues.Add(New BExDeSer_VariableValues With {.VNAM = lVariable.Name, .SIGN = If(lLine.Sign = BExFilters.BExSign.SignE, "E", "I"), _
                        .OPT = lLine.Operator.ToString.Substring(2), .LOW = lLine.LowExt, .HIGH = lLine.HighExt})
                Next
            Next
            lContainer.Definitions = lDefinitions.ToArray
            lContainer.Values = lValues.ToArray
            Return lContainer
        End Function

        ''' <summary>Takes the values a workbook kept (or a request, pages of VERSION 1); they apply as soon as a query declares the variable.</summary>
        Friend Sub Deserialize(ByVal iValues As IEnumerable(Of BExDeSer_VariableValues))
            If iValues Is Nothing Then Return
            For Each lValue As BExDeSer_VariableValues In iValues
                AddStoredValue(lValue.VNAM, lValue.SIGN, lValue.OPT, lValue.LOW, lValue.HIGH)
            Next
            pVariables.Clear()
        End Sub

        Friend Sub Deserialize(ByVal iContainer As BExDeSer_VariableContainer)
            Deserialize(iContainer.Values)
        End Sub

        Private Sub AddStoredValue(ByVal iName As String, ByVal iSign As String, ByVal iOption As String, ByVal iLow As String, ByVal iHigh As String)
            If Not pStoredValues.ContainsKey(iName) Then pStoredValues(iName) = New List(Of BExFilters.BExSelectOptionLine)
            If iLow <> "" OrElse iHigh <> "" Then pStoredValues(iName).Add(NewLine(iSign, iOption, iLow, iHigh))
        End Sub

    End Class

End Namespace
