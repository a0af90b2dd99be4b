' Implements a dialog for creating or editing a local formula on a structure. Init fills a members
' tree with the structure's visible members that are not local formulas, and fills a function tree
' with formula functions. Keypad buttons and tree picks insert text into the formula box through
' the clipboard. Each change to that text runs CheckFrontendFormula, which tokenizes, parses and
' builds a term with BuildTerm and its helpers, colours the text and toggles OK. On OK the formula
' is parsed and built again and checked by the structure's member collection; BExThreads then runs
' SubmitDialog, which stores the term under the existing guid or a new one.
Imports System.Threading
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports BExCommon = dramevel.bi.et.common


''' <summary>
''' A dialog instance serves one formula: Init decides between create and edit mode by whether pGuid
''' gets set, and the fields below carry that state up to SubmitDialog.
''' </summary>
Friend NotInheritable Class BExHWindLocalFormula       ' local formula implementation
    Inherits System.Windows.Forms.Form

#Region "Member variables"

    ''' <summary>
    ''' The dimension whose Members fill the tree, resolve member references, check the formula and
    ''' finally receive it through AddLocalFormula.
    ''' </summary>
    Private pStructure As BExDimension                 ' the structure
    ''' <summary>
    ''' Overwritten by every CheckFrontendFormula run and again in btnOkay_Click, so SubmitDialog
    ''' stores the term built at the moment OK was clicked.
    ''' </summary>
    Private pBExTerm As BExMembers.BExTerm             ' the formula term
    ''' <summary>
    ''' Filled from tbxName in btnOkay_Click and passed as the text argument of AddLocalFormula.
    ''' </summary>
    Private pText As String                            ' formula text
    ''' <summary>
    ''' ElementUID of the member being edited; it stays Nothing for a new formula until SubmitDialog
    ''' assigns a generated one.
    ''' </summary>
    Private pGuid As String                            ' formula guid
    ''' <summary>
    ''' Result of the last CheckFrontendFormula run; EnableDisableButton reads it to gate the OK
    ''' button.
    ''' </summary>
    Private pFormulaCorrect As Boolean                 ' true if formula is correct

#End Region

#Region "Constructors"

    ''' <summary>
    ''' iMember is optional: passing a LocalFormula member opens it for editing, while Nothing or
    ''' any other member type starts an empty formula.
    ''' </summary>
    Public Sub New(ByVal iStructure As BExDimension, Optional ByVal iMember As BExMember = Nothing)
        MyBase.New()

        InitializeComponent()
        ' Init must run after InitializeComponent because it writes to the designer-created
        ' controls and trees.
        Init(iStructure, iMember)
    End Sub

#End Region

#Region "Form layout"


    ''' <summary>
    ''' Every keypad handler follows the same pattern: put one character on the clipboard, pause 10
    ''' ms, then paste at the caret, replacing any selected text. This overwrites the user's
    ''' clipboard, and the paste raises TextChanged, which revalidates the formula.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        System.Windows.Forms.Clipboard.SetDataObject("7")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        System.Windows.Forms.Clipboard.SetDataObject("8")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        System.Windows.Forms.Clipboard.SetDataObject("9")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button4.Click
        System.Windows.Forms.Clipboard.SetDataObject("-")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button5.Click
        System.Windows.Forms.Clipboard.SetDataObject("4")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button6.Click
        System.Windows.Forms.Clipboard.SetDataObject("5")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button7.Click
        System.Windows.Forms.Clipboard.SetDataObject("6")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button8.Click
        System.Windows.Forms.Clipboard.SetDataObject("+")
        ' This handler waits twice, 20 ms in total, before pasting the plus sign.
        Thread.Sleep(10)
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    ''' <summary>
    ''' Button numbers do not follow the digits they insert: Button12 inserts 1, Button11 inserts 2,
    ''' and Button10 inserts 3.
    ''' </summary>
    Private Sub Button12_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button12.Click
        System.Windows.Forms.Clipboard.SetDataObject("1")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button11_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button11.Click
        System.Windows.Forms.Clipboard.SetDataObject("2")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button10.Click
        System.Windows.Forms.Clipboard.SetDataObject("3")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button9.Click
        System.Windows.Forms.Clipboard.SetDataObject("*")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button17_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button17.Click
        System.Windows.Forms.Clipboard.SetDataObject("/")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button16_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button16.Click
        System.Windows.Forms.Clipboard.SetDataObject("0")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button13_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button13.Click
        System.Windows.Forms.Clipboard.SetDataObject("(")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button14_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button14.Click
        System.Windows.Forms.Clipboard.SetDataObject(")")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button15_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button15.Click
        System.Windows.Forms.Clipboard.SetDataObject(".")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

    Private Sub Button19_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button19.Click
        System.Windows.Forms.Clipboard.SetDataObject("^")
        Thread.Sleep(10)
        Me.tbxText.Paste()
    End Sub

#End Region

#Region "Local Subs"

    ' ok button
    Private Sub btnOkay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOkay.Click
        ' The parser is a syntax instance used through its Parser type; it takes the token list
        ' collected below.
        Dim lParser As BExCommon.FormulaParser.Parser = New FormulaParser.syntax
        Dim lTokens As New FormulaParser.tokens
        Dim lTree As BExCommon.FormulaParser.SYMBOL
        Dim llist As New ArrayList


        'name
        If tbxName.Text = "" Then
            MsgBox(BExAddInTexts.PleaseEnterADescription, MsgBoxStyle.Exclamation, BExAddInTexts.BusinessExplorer)
            Return
        End If

        'formula
        Try
            lTokens.Start(tbxText.Text)

            For Each lToken As BExCommon.FormulaParser.SYMBOL In lTokens
                llist.Add(lToken)
            Next

            ' Parse failures appear as ToolsStopException or NullReferenceException; both lead to
            ' the same syntax-error message and keep the dialog open.
            lTree = lParser.Parse(llist)
        Catch MErr As BExCommon.FormulaParser.ToolsStopException
            MsgBox(BExAddInTexts.SyntaxErrorInFormula, MsgBoxStyle.Critical, BExAddInTexts.BusinessExplorer)
            Return
        Catch NullRef As NullReferenceException
            MsgBox(BExAddInTexts.SyntaxErrorInFormula, MsgBoxStyle.Critical, BExAddInTexts.BusinessExplorer)
            Return
        End Try
        ' Any exception not handled inside, including one from CheckLocalFormula or the submit, is
        ' rethrown wrapped with the message CriticalProgramError.
        Try
            Try
                ' The term is rebuilt from the fresh tree so the stored term matches the text at
                ' the time of the click, whatever the last validation left behind.
                pBExTerm = BuildTerm(lTree)
            Catch ix As InvalidFormula
                MsgBox(BExAddInTexts.SyntaxErrorInFormula, MsgBoxStyle.Critical, BExAddInTexts.BusinessExplorer)
                Return
            End Try
            pText = tbxName.Text
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' pGuid is Nothing for a new formula. If the check fails, the cursor is reset before
            ' the modal popup shows the application's messages, and the dialog stays open for
            ' correction.
            If Not pStructure.Members.CheckLocalFormula(pGuid, tbxName.Text, pBExTerm) Then
                Me.Cursor = System.Windows.Forms.Cursors.Default
                Dim lBExPopup As System.Windows.Forms.Form = New BExMessagePopup(pStructure.Request.DataProvider.Application.Messages)
                lBExPopup.ShowDialog()
                Return
            End If

            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' SubmitDialog runs through BExThreads with the application object; the form closes
            ' only after Process returns.
            BExThreads.Process(New BExThreads.SubmitDialogue(AddressOf SubmitDialog), pStructure.Request.DataProvider.Application)
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Me.Close()

        Catch lEx As Exception
            Throw New Exception("CriticalProgramError", lEx)
        End Try
    End Sub

    ' build a recursive term from a formula
    Private Function BuildTerm(ByVal iNode As BExCommon.FormulaParser.SYMBOL) As BExMembers.BExTerm
        ' Dispatches on the runtime type of the parse node. A Nothing node, left behind when
        ' parsing failed, matches none of the TypeOf tests and so ends in InvalidFormula.
        If TypeOf iNode Is FormulaParser.FORMULA Then
            Return (BuildTermFromFormula(CType(iNode, FormulaParser.FORMULA)))
        ElseIf TypeOf iNode Is FormulaParser.NUMBER Then
            Return (BuildTermFromNumber(CType(iNode, FormulaParser.NUMBER)))
        ElseIf TypeOf iNode Is FormulaParser.MEMBER Then
            Return (BuildTermFromMember(CType(iNode, FormulaParser.MEMBER)))
        Else
            Throw New InvalidFormula
        End If

    End Function

    ' build a recursive term from a formula
    Private Function BuildTermFromFormula(ByVal iNode As FormulaParser.FORMULA) As BExMembers.BExTerm
        Dim lTerm1 As BExMembers.BExTerm
        Dim lTerm2 As BExMembers.BExTerm
        ' The code expects four shapes of children. One child wraps a single symbol. An opening
        ' bracket first means "( formula )", so the inner formula is kids(1). Four children mean
        ' function, bracket, argument, bracket, with the argument at kids(2). Anything else is
        ' left, operator, right.
        If iNode.kids.Count = 1 Then
            Return (BuildTerm(CType(iNode.kids(0), BExCommon.FormulaParser.SYMBOL)))
        Else
            If TypeOf iNode.kids(0) Is FormulaParser.OPENING_BRACKET Then
                Return (BuildTerm(CType(iNode.kids(1), BExCommon.FormulaParser.SYMBOL)))
            Else
                If iNode.kids.Count = 4 Then
                    Return (BuildTermFromFunction(CType(iNode.kids(0), FormulaParser.FUNCTION), CType(iNode.kids(2), FormulaParser.FORMULA)))
                Else
                    ' Both operands are built before the operator is inspected. For "2*3", kids(0)
                    ' builds term 2 and kids(2) builds term 3, the TIMES node selects Mulitply,
                    ' and the tree shape from the parser alone decides precedence.
                    lTerm1 = (BuildTermFromFormula(CType(iNode.kids(0), FormulaParser.FORMULA)))
                    lTerm2 = (BuildTermFromFormula(CType(iNode.kids(2), FormulaParser.FORMULA)))
                    If TypeOf iNode.kids(1) Is FormulaParser.PLUS Then
                        Return lTerm1.Add(lTerm2)
                    ElseIf TypeOf iNode.kids(1) Is FormulaParser.MINUS Then
                        Return lTerm1.Substract(lTerm2)
                    ElseIf TypeOf iNode.kids(1) Is FormulaParser.TIMES Then
                        Return lTerm1.Mulitply(lTerm2)
                    ElseIf TypeOf iNode.kids(1) Is FormulaParser.BY Then
                        Return lTerm1.Divide(lTerm2)
                    ElseIf TypeOf iNode.kids(1) Is FormulaParser.POWER Then
                        Return lTerm1.Power(lTerm2)
                    Else
                        Throw New InvalidFormula
                    End If
                End If
            End If
        End If
    End Function

    ' build a recursive term from a Function
    Private Function BuildTermFromFunction(ByVal iNode As FormulaParser.FUNCTION, ByVal iFormula As FormulaParser.FORMULA) As BExMembers.BExTerm
        ' The argument term is built first and then the named operation is applied to it. Each of
        ' the 26 names offered in InitFunctionTree has a case here, so a new function must be
        ' added in both places. Any other name throws InvalidFormula.
        Select Case iNode.yytext
            Case "EXP" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Exp)
            Case "LOG" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Log)
            Case "LOG10" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Log10)
            Case "NODIM" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.NODIM)
            Case "SQRT" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Sqrt)
            Case "ABS" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Abs)
            Case "CEIL" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Ceil)
            Case "FLOOR" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Floor)
            Case "FRAC" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Frac)
            Case "MAX0" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Max0)
            Case "MIN0" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Min0)
            Case "SIGN" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Sign)
            Case "TRUNC" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Trunc)
            Case "SIN" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Sin)
            Case "SINH" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Sinh)
            Case "COS" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Cos)
            Case "COSH" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Cosh)
            Case "TAN" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Tan)
            Case "TANH" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Tanh)
            Case "ASIN" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.ASin)
            Case "ACOS" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.ACos)
            Case "ATAN" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.ATan)
            Case "DATE" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.[DATE])
            Case "TIME" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.Time)
            Case "NOERR" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.NOERR)
            Case "NDIV0" : Dim lterm As BExMembers.BExTerm = BuildTerm(iFormula) : Return (lterm.NDiv0)
            Case Else
                Throw New InvalidFormula
        End Select
    End Function

    ' build a recursive term from a number
    Private Function BuildTermFromNumber(ByVal iNode As FormulaParser.NUMBER) As BExMembers.BExTerm
        ' Double.Parse uses the current thread culture to read the digits the tokenizer accepted
        ' as a number.
        Return (New BExMembers.BExTerm(Double.Parse(iNode.yytext)))
    End Function

    ' build a recursive term from a member name
    Private Function BuildTermFromMember(ByVal iNode As FormulaParser.MEMBER) As BExMembers.BExTerm
        ' Member references arrive quoted, and Substring(1, Length - 2) drops the first and last
        ' character, so "'Sales'" becomes Sales. This matches the quotes that CopySelectedMember
        ' adds.
        Dim lMember As BExMember
        For Each lMember In pStructure.Members
            ' The filter is the same one Init uses for the tree, so hidden members and other local
            ' formulas cannot be referenced; the first member whose Text matches wins.
            If lMember.Text = iNode.yytext.Substring(1, iNode.yytext.Length - 2) And lMember.Type <> BExMember.BExMemberType.LocalFormula And lMember.Visiblity <> BExMember.BExVisibility.Hidden Then
                Return (New BExMembers.BExTerm(lMember))
            End If
        Next
        ' No eligible member with that text exists, so the reference is rejected like any other
        ' invalid formula.
        Throw New InvalidFormula
    End Function

    ' initialization
    Private Sub Init(ByVal iStructure As BExDimension, ByVal iMember As BExMember)
        Dim lTreeNodeColl As New ArrayList
        Dim lMember As BExMember
        Dim lTreeNode As Windows.Forms.TreeNode

        pStructure = iStructure
        lblTraceFileName.Text = BExAddInTexts.Description
        lblText.Text = BExAddInTexts.Formula
        Me.Text = BExAddInTexts.LocalFormula
        ' Only a LocalFormula member prefills the name and text and sets pGuid; any other member
        ' passed in is ignored, so OK then creates a new formula.
        If Not iMember Is Nothing Then
            If iMember.Type = BExMember.BExMemberType.LocalFormula Then
                pGuid = iMember.ElementUID
                tbxName.Text = iMember.Text
                tbxText.Text = iMember.FormulaString
            End If
        End If

        ' Each tree node's Tag holds its BExMember, which CopySelectedMember reads back when the
        ' node is picked.
        For Each lMember In pStructure.Members
            If lMember.Type <> BExMember.BExMemberType.LocalFormula And lMember.Visiblity <> BExMember.BExVisibility.Hidden Then
                lTreeNode = New TreeNode(lMember.Text)
                lTreeNode.Tag = lMember
                lTreeNodeColl.Add(lTreeNode)
            End If
        Next

        ' All member nodes hang under one root labelled with the structure's text; the root has no
        ' Tag.
        lTreeNode = New Windows.Forms.TreeNode(pStructure.Text, CType(lTreeNodeColl.ToArray(GetType(Windows.Forms.TreeNode)), Windows.Forms.TreeNode()))

        Me.trvMembers.Nodes.Add(lTreeNode)
        ' The prefilled text is validated, coloured and reflected in the OK state before the
        ' dialog is shown.
        InitFunctionTree()
        CheckFrontendFormula()
        EnableDisableButton()
        InitAccessibility()

    End Sub

    Private Sub InitAccessibility()
        tbxName.AccessibleName = BExAddInTexts.Description
        tbxText.AccessibleName = BExAddInTexts.Formula
    End Sub

    Private Sub InitFunctionTree()
        ' VB array bounds are inclusive, so (11) gives 12 slots, indices 0 to 11, one per function
        ' listed.
        Dim lTreeNodeCol1(11) As TreeNode
        lTreeNodeCol1(0) = New TreeNode("EXP")
        lTreeNodeCol1(1) = New TreeNode("LOG")
        lTreeNodeCol1(2) = New TreeNode("LOG10")
        lTreeNodeCol1(3) = New TreeNode("SQRT")
        lTreeNodeCol1(4) = New TreeNode("ABS")
        lTreeNodeCol1(5) = New TreeNode("CEIL")
        lTreeNodeCol1(6) = New TreeNode("FLOOR")
        lTreeNodeCol1(7) = New TreeNode("FRAC")
        lTreeNodeCol1(8) = New TreeNode("MAX0")
        lTreeNodeCol1(9) = New TreeNode("MIN0")
        lTreeNodeCol1(10) = New TreeNode("SIGN")
        lTreeNodeCol1(11) = New TreeNode("TRUNC")
        ' Function names sit under group nodes; CopySelectedFunction recognises a group by its
        ' missing Parent and inserts nothing for it.
        Dim lTreeNode As Windows.Forms.TreeNode = New Windows.Forms.TreeNode(BExAddInTexts.MathFunctionName, lTreeNodeCol1)
        Me.trvFunctions.Nodes.Add(lTreeNode)

        Dim lTreeNodeCol2(8) As TreeNode
        lTreeNodeCol2(0) = New TreeNode("SIN")
        lTreeNodeCol2(1) = New TreeNode("COS")
        lTreeNodeCol2(2) = New TreeNode("TAN")
        lTreeNodeCol2(3) = New TreeNode("SINH")
        lTreeNodeCol2(4) = New TreeNode("COSH")
        lTreeNodeCol2(5) = New TreeNode("TANH")
        lTreeNodeCol2(6) = New TreeNode("ASIN")
        lTreeNodeCol2(7) = New TreeNode("ACOS")
        lTreeNodeCol2(8) = New TreeNode("ATAN")
        Dim lTreeNode2 As Windows.Forms.TreeNode = New Windows.Forms.TreeNode(BExAddInTexts.TrigFunctionName, lTreeNodeCol2)
        Me.trvFunctions.Nodes.Add(lTreeNode2)

        Dim lTreeNodeCol3(4) As TreeNode
        lTreeNodeCol3(0) = New TreeNode("NODIM")
        lTreeNodeCol3(1) = New TreeNode("DATE")
        lTreeNodeCol3(2) = New TreeNode("TIME")
        lTreeNodeCol3(3) = New TreeNode("NDIV0")
        lTreeNodeCol3(4) = New TreeNode("NOERR")

        Dim lTreeNode3 As Windows.Forms.TreeNode = New Windows.Forms.TreeNode(BExAddInTexts.DataFunctionName, lTreeNodeCol3)
        Me.trvFunctions.Nodes.Add(lTreeNode3)
    End Sub

    ' save configuration
    Private Sub SubmitDialog()
        ' In VB a Nothing string compares equal to "", so a new formula gets a fresh GetGuid25
        ' value, while an edited one passes its own ElementUID again.
        If pGuid = "" Then pGuid = BExGUID.GetGuid25
        pStructure.Members.AddLocalFormula(pGuid, pText, pBExTerm)
    End Sub

    ''' <summary>
    ''' Typing a description can enable OK only if the last validation of the formula text
    ''' succeeded.
    ''' </summary>
    Private Sub tbxName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxName.TextChanged
        EnableDisableButton()
    End Sub

    Public Sub CopySelectedMember()
        If Me.trvMembers.SelectedNode Is Nothing Then
            Exit Sub
        End If
        ' The root node has no Tag, so picking it puts an empty string on the clipboard and the
        ' paste inserts nothing.
        Dim lMember As BExMember = CType(trvMembers.SelectedNode.Tag, BExMember)
        If lMember Is Nothing Then
            System.Windows.Forms.Clipboard.SetDataObject("")
        Else
            ' The single quotes form the member-reference syntax that BuildTermFromMember strips
            ' off.
            System.Windows.Forms.Clipboard.SetDataObject("'" + lMember.Text + "'")
        End If
        Thread.Sleep(10)
        tbxText.Paste()
        ' Clearing the selection lets the same member be picked again, because AfterSelect fires
        ' only when the selection changes.
        Me.trvMembers.SelectedNode = Nothing
    End Sub

    Public Sub CopySelectedFunction()
        If Me.trvFunctions.SelectedNode Is Nothing Then
            Exit Sub
        End If
        If Me.trvFunctions.SelectedNode.Parent Is Nothing Then
            ' node is func group
        Else
            ' node is a function
            System.Windows.Forms.Clipboard.SetDataObject(Me.trvFunctions.SelectedNode.Text + "()")
            Thread.Sleep(10)
            tbxText.Paste()
            Me.trvMembers.SelectedNode = Nothing
            Me.trvFunctions.SelectedNode = Nothing
        End If

    End Sub

    Private Sub trvMembers_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvMembers.AfterSelect
        ' Only mouse selections insert text, so arrow-key navigation moves through the tree
        ' without editing the formula; Enter is handled by the KeyPress handlers instead.
        If e.Action = TreeViewAction.ByMouse Then
            CopySelectedMember()
        End If
    End Sub

    Private Sub trvFunctions_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvFunctions.AfterSelect
        If e.Action = TreeViewAction.ByMouse Then
            CopySelectedFunction()
        End If
    End Sub

    Private Sub trvMembers_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles trvMembers.KeyPress
        ' The Enter key value 13 equals the carriage-return character that KeyPress delivers for
        ' Enter.
        If AscW(e.KeyChar) = System.Windows.Forms.Keys.Enter Then
            ' Complete Enter Return
            CopySelectedMember()
        End If
    End Sub

    Private Sub trvFunctions_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles trvFunctions.KeyPress
        If AscW(e.KeyChar) = System.Windows.Forms.Keys.Enter Then
            ' Complete Enter Return
            CopySelectedFunction()
        End If
    End Sub

    ''' <summary>
    ''' Every edit, whether typed, pasted by a button or inserted from a tree, revalidates the
    ''' formula.
    ''' </summary>
    Private Sub tbxText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxText.TextChanged
        CheckFrontendFormula()
    End Sub


    ' function to validate the formula in the frontend
    Private Sub CheckFrontendFormula()
        Dim lParser As BExCommon.FormulaParser.Parser = New FormulaParser.syntax
        Dim lTokens As New FormulaParser.tokens
        Dim lTree As BExCommon.FormulaParser.SYMBOL = Nothing
        Dim llist As New ArrayList

        ' A new font is created on every call; the block after validation either assigns it to
        ' lblText or disposes it.
        Dim lFontNormal As New System.Drawing.Font(New Drawing.FontFamily("Microsoft Sans Serif"), 8, Drawing.FontStyle.Regular)

        ' The formula is assumed correct first, and each failing stage below clears the flag.
        pFormulaCorrect = True

        Try
            ' Empty text is treated as incorrect without calling the tokenizer or parser.
            If tbxText.Text = "" Then
                pFormulaCorrect = False
                EnableDisableButton()
            Else
                Try
                    lTokens.Start(tbxText.Text)

                    For Each lToken As BExCommon.FormulaParser.SYMBOL In lTokens
                        llist.Add(lToken)
                    Next

                    ' If parsing throws, lTree stays Nothing, and the BuildTerm call below then
                    ' throws InvalidFormula, so the flag stays False.
                    lTree = lParser.Parse(llist)
                Catch MErr As BExCommon.FormulaParser.ToolsStopException
                    pFormulaCorrect = False
                Catch NullRef As NullReferenceException
                    pFormulaCorrect = False
                End Try
                Try
                    ' pBExTerm is overwritten even while the text is still being edited;
                    ' btnOkay_Click rebuilds it before use.
                    pBExTerm = BuildTerm(lTree)
                Catch ix As InvalidFormula
                    pFormulaCorrect = False
                End Try
            End If
        Catch ex As Exception
            pFormulaCorrect = False
        End Try

        ' Red text is the only feedback given while typing; the detailed syntax message appears
        ' only on OK.
        If pFormulaCorrect Then
            tbxText.ForeColor = Color.Black
        Else
            tbxText.ForeColor = Color.Red
        End If

        ' The label keeps its current font when that font is already equal to the new one, and the
        ' unused new font is disposed.
        If lblText.Font.Equals(lFontNormal) Then
            lFontNormal.Dispose()
        Else
            lblText.Font = lFontNormal
        End If
        EnableDisableButton()
    End Sub

    Private Sub EnableDisableButton()
        ' OK is enabled only when a description exists, the last validation passed and the formula
        ' text is non-empty.
        If tbxName.Text <> "" And pFormulaCorrect Then
            If tbxText.Text = "" Then
                btnOkay.Enabled = False
            Else
                btnOkay.Enabled = True
            End If
        Else
            btnOkay.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' While a tree has focus there is no AcceptButton, so Enter reaches the tree's KeyPress
    ''' handler and inserts the selected item instead of clicking OK.
    ''' </summary>
    Private Sub trvMembers_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles trvMembers.GotFocus
        Me.AcceptButton = Nothing
    End Sub

    Private Sub trvFunctions_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles trvFunctions.GotFocus
        Me.AcceptButton = Nothing
    End Sub

    ''' <summary>
    ''' When focus leaves a tree, Enter is again bound to the OK button.
    ''' </summary>
    Private Sub trvMembers_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles trvMembers.LostFocus
        Me.AcceptButton = btnOkay
    End Sub

    Private Sub trvFunctions_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles trvFunctions.LostFocus
        Me.AcceptButton = btnOkay
    End Sub
#End Region

    ''' <summary>
    ''' Signals a parse tree or a member reference that cannot be turned into a term; btnOkay_Click
    ''' reports it as a syntax error and CheckFrontendFormula marks the text incorrect.
    ''' </summary>
    Friend Class InvalidFormula
        Inherits System.Exception

        Public Sub New()
        End Sub
    End Class

End Class
