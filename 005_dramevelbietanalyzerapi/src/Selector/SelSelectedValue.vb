Imports dramevel.bi.et.analyzer.api

Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>An entry of a selection: a select-option line on a characteristic (keys are the same inside and outside).</summary>
    Friend Class SelSelectedValue
        Implements ISelFullSelectedValue, ISelSelectedValue

        Private ReadOnly pInfoObject As String
        ''' <summary>
        ''' "E" means exclude; Line and ToString treat any other sign as include.
        ''' </summary>
        Private ReadOnly pSign As String
        ''' <summary>
        ''' The operator code without its "Op" prefix, such as "EQ" or "BT".
        ''' </summary>
        Private ReadOnly pOperator As String
        Private ReadOnly pLow As String
        Private ReadOnly pHigh As String

        Friend Sub New(ByVal iInfoObject As String, ByVal iSign As String, ByVal iOperator As String, ByVal iLow As String, ByVal iHigh As String)
            pInfoObject = iInfoObject
            pSign = iSign
            pOperator = iOperator
            pLow = iLow
            ' A Nothing high value becomes "" so that Kind and ToString can compare it with "".
            pHigh = If(iHigh, "")
        End Sub

        Friend Shared Function FromLine(ByVal iInfoObject As String, ByVal iLine As BExFilters.BExSelectOptionLine) As SelSelectedValue
            ' Drops the first two characters of the operator's enum name, so OpBT becomes "BT";
            ' every sign other than SignE becomes "I".
            Return New SelSelectedValue(iInfoObject, If(iLine.Sign = BExFilters.BExSign.SignE, "E", "I"), iLine.Operator.ToString.Substring(2), iLine.LowExt, iLine.HighExt)
        End Function

        ''' <summary>The entry as a filter line of the engine.</summary>
        Friend Function Line() As BExFilters.BExSelectOptionLine
            ' Adds "Op" back and parses the name with case-sensitive matching, so "bt" or an
            ' unknown code makes Enum.Parse throw.
            Return BExFilters.NewLine(If(pSign = "E", BExFilters.BExSign.SignE, BExFilters.BExSign.SignI), CType([Enum].Parse(GetType(BExFilters.BExOperator), "Op" & pOperator), BExFilters.BExOperator), pLow, pHigh)
        End Function

        ''' <summary>0: a single value, 1: a hierarchy node, 2: a range (any other operator).</summary>
        Friend ReadOnly Property Kind As Integer
            Get
                ' EQ with an empty high value gives 0; EQ with a high value (a node's InfoObject)
                ' gives 1; BT, CP and every other operator give 2.
                Return If(pOperator <> "EQ", 2, If(pHigh <> "", 1, 0))
            End Get
        End Property

        Public ReadOnly Property InfoObjectName As String Implements ISelFullSelectedValue.InfoObjectName
            Get
                Return pInfoObject
            End Get
        End Property

        Public ReadOnly Property ValueLowExt As Object Implements ISelFullSelectedValue.ValueLowExt
            Get
                ' The external, unconverted and internal low values all return this same string.
                Return pLow
            End Get
        End Property

        Public ReadOnly Property ValueLowExtNC As String Implements ISelFullSelectedValue.ValueLowExtNC
            Get
                Return pLow
            End Get
        End Property

        Public ReadOnly Property ValueLowInt As String Implements ISelSelectedValue.ValueLowInt
            Get
                Return pLow
            End Get
        End Property

        Public ReadOnly Property ValueHighExt As Object Implements ISelFullSelectedValue.ValueHighExt
            Get
                Return pHigh
            End Get
        End Property

        Public ReadOnly Property ValueOperator As Object Implements ISelFullSelectedValue.ValueOperator
            Get
                Return pOperator
            End Get
        End Property

        Public ReadOnly Property ValueSign As Object Implements ISelFullSelectedValue.ValueSign
            Get
                Return pSign
            End Get
        End Property

        ''' <summary>The entry as the selector lists it, e.g. "EQ DE", "not BT 2023 - 2024".</summary>
        Public Overrides Function ToString() As String
            ' Sign "E", operator "BT", low "2023" and high "2024" give "not BT 2023 - 2024"; the
            ' high value is shown only for BT.
            Return If(pSign = "E", "not ", "") & pOperator & " " & pLow & If(pOperator = "BT", " - " & pHigh, "")
        End Function

    End Class

End Namespace
