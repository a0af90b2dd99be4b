Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api
Imports System.Xml
Imports System.Xml.Serialization
Imports dramevel.bi.et.analyzer.api.variables
Imports dramevel.bi.et.common

''' <summary>
''' Klasse stellt den Execute Planning Sequence Command dar.
''' </summary>	
<CLSCompliant(False)> _
Public Class BExPSeqCommand
    Inherits UserControl
    Implements BExWizStepControl

    ''' <summary>
    ''' Raised whenever the chosen sequence changes (assign, change, create, delete) so the wizard
    ''' host can query SupportsFinish, SupportsBack and SupportsNext again and refresh its buttons.
    ''' </summary>
    Private Event BExWizStepControl_AdjustButtons() Implements BExWizStepControl.AdjustButtons

    ''' <summary>
    ''' Column names shared by UpdateVariables, which builds the grid's DataTable and column styles,
    ''' and Finish, which reads Name and Value back out of the rows.
    ''' </summary>
    Private Const cColumnVariableName As String = "Name"
    Private Const cColumnVariableText As String = "Text"
    Private Const cColumnVariableValue As String = "Value"
    Private Const cColumnVariableHelp As String = "Help"

    ' Helper Variablen
    Private pParent As BExWizStepControl
    ''' <summary>
    ''' Description of the sequence picked in the assign dialog; while it is empty,
    ''' PlanningSequenceText falls back to the technical name in the text box.
    ''' </summary>
    Private pPlanningSequenceText As String

    Public ReadOnly Property Application() As BExExcelApplication Implements BExWizStepControl.Application
        Get
            ' Delegates to the parent step; only the Friend constructor sets pParent, so this
            ' depends on the control having been built through it.
            Return pParent.Application
        End Get
    End Property

    ''' <summary>
    ''' Display text for the command: the stored description when there is one, otherwise the
    ''' technical name currently in the text box.
    ''' </summary>
    Private ReadOnly Property PlanningSequenceText() As String
        Get
            If pPlanningSequenceText = "" Then
                Return tbxPFuncName.Text
            Else
                Return pPlanningSequenceText
            End If
        End Get
    End Property

    ''' <summary>
    ''' Private, so instances are created only through the Friend constructor that supplies a parent
    ''' step.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        'This call is required by the Win Form Designer.
        InitializeComponent()

        ' Init has to run after InitializeComponent because it configures the controls the
        ' designer creates.
        Init()
    End Sub

    Friend Sub New(ByVal iParent As BExWizStepControl)
        ' Me.New runs first, so all controls exist before the parent step is assigned.
        Me.New()
        pParent = iParent
    End Sub

    Public Function Control() As UserControl Implements BExWizStepControl.Control
        Return Me
    End Function

    ''' <summary>
    ''' Builds the command as an ordered list of name/value pairs: CMD, PLANNING_SEQUENCE_NAME, the
    ''' optional delta flags, then one VAR_NAME_n/VAR_VALUE_n pair per grid row.
    ''' </summary>
    Public Function Finish(ByRef eText As String) As BExDeSer_ItemProp() Implements BExWizStepControl.Finish
        Dim vResultList As New ArrayList
        Dim vResult As BExDeSer_ItemProp

        ' The caller gets the stored description, or the technical name, as the command's display text.
        eText = PlanningSequenceText

        vResult.Name = "CMD"
        vResult.Value = "EXECUTE_PLANNING_SEQUENCE"
        vResultList.Add(vResult)

        vResult.Name = "PLANNING_SEQUENCE_NAME"
        vResult.Value = tbxPFuncName.Text
        vResultList.Add(vResult)

        'Add parameters for delta information 
        If pDeltaPlanningSettings.cbxProcessChangedData.Checked Then
            vResult.Name = "PROCESS_CHANGED_DATA"
            vResult.Value = "X"
            vResultList.Add(vResult)

            If pDeltaPlanningSettings.cbxSpecifyAggregationLevel.Checked Then
                If pDeltaPlanningSettings.tbxAggregationLevel.Text <> "" Then
                    vResult.Name = "AGGREGATION_LEVEL"
                    vResult.Value = pDeltaPlanningSettings.tbxAggregationLevel.Text
                    vResultList.Add(vResult)
                End If
            End If
        End If
        'End PlanningSequence_Delta
        Dim vPSVariables As DataTable = CType(dgrVariables.DataSource, DataTable)
        ' DataSource is Nothing until UpdateVariables has loaded variables, and again after an
        ' empty reply, in which case no variable pairs are added.
        If Not (vPSVariables Is Nothing) Then
            Dim vCounter As Integer
            For Each vPSVariableRow As DataRow In vPSVariables.Rows
                ' The counter starts at 0 and is incremented before use, so numbering is 1-based:
                ' two rows give VAR_NAME_1, VAR_VALUE_1, VAR_NAME_2, VAR_VALUE_2.
                vCounter += 1
                vResult.Name = "VAR_NAME_" & vCounter.ToString
                vResult.Value = vPSVariableRow(cColumnVariableName).ToString
                vResultList.Add(vResult)

                vResult.Name = "VAR_VALUE_" & vCounter.ToString
                vResult.Value = vPSVariableRow(cColumnVariableValue).ToString
                vResultList.Add(vResult)
            Next
        End If

        ' ToArray with the element type yields a typed array that the CType converts to the
        ' interface's return type.
        Return CType(vResultList.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
    End Function

    Public Function LastControl() As BExWizStepControl Implements BExWizStepControl.LastControl
        Return pParent
    End Function

    Public Function [Next]() As BExWizStepControl Implements BExWizStepControl.Next
        ' This step is the last one; SupportsNext returns False, and calling Next anyway throws.
        Throw New Exception("Not Supported")
    End Function

    Public Function SupportsBack() As Boolean Implements BExWizStepControl.SupportsBack
        Return True
    End Function

    Public Function SupportsFinish() As Boolean Implements BExWizStepControl.SupportsFinish
        ' Finish is offered only once a technical name is present; every handler that changes the
        ' name raises AdjustButtons so the host re-evaluates this.
        If tbxPFuncName.Text <> "" Then Return True
        Return False
    End Function

    Public Function SupportsNext() As Boolean Implements BExWizStepControl.SupportsNext
        Return False
    End Function

    Private Sub Init()
        ' Runs the set-up steps in sequence: accessibility, icons, texts, then control states;
        ' tooltips are set by the hover handlers.
        InitAccessibility()
        InitIcons()
        InitTexts()
        InitProperties()
    End Sub

    Private Sub InitAccessibility()

    End Sub

    Private Sub InitIcons()
        ' Each button takes its image by index from the shared small image list.
        btnCreatePlanningSequence.ImageList = BExSharedImageList.SmallImageList
        btnCreatePlanningSequence.ImageIndex = 146

        btnChangePlanningSequence.ImageList = BExSharedImageList.SmallImageList
        btnChangePlanningSequence.ImageIndex = 16

        btnDeletePlanningSequence.ImageList = BExSharedImageList.SmallImageList
        btnDeletePlanningSequence.ImageIndex = 10

        btnAssignPlanningSequence.ImageList = BExSharedImageList.SmallImageList
        btnAssignPlanningSequence.ImageIndex = 58
    End Sub

    Private Sub InitProperties()
        ' The grid stays hidden until UpdateVariables has loaded at least one variable.
        dgrVariables.Visible = False

        ' Create and change open the planning workbench by its URL; if the configured URL does not
        ' begin with "http" (compared in lower case), both buttons are disabled while assign and
        ' delete stay usable.
        If Not Communication.BExURLServices.PlanningWorkbenchUrl.ToLower.StartsWith("http") Then
            btnCreatePlanningSequence.Enabled = False
            btnChangePlanningSequence.Enabled = False
        End If

        If Not BExUtil.isActiveANA_PROCESS_DELTAS Then
            pDeltaPlanningSettings.Visible = False
            ' Sets the grid height to the distance from the hidden panel's top to the grid's
            ' current bottom, less 5 pixels; e.g. grid bottom 300 and panel top 120 give 175.
            dgrVariables.Height = dgrVariables.Bottom - pDeltaPlanningSettings.Top - 5
        End If
    End Sub

    Private Sub InitTexts()
        gbxPlanningSequence.Text = BExAddInTexts.ExecutePlanningSequence
        lblPlaningFunctionName.Text = BExAddInTexts.PlanningSequenceName
    End Sub

    Private Sub InitTooltips()
        ' Each hover handler is called directly with Nothing arguments, so all tooltips get
        ' registered up front.
        btnAssignPlanningSequence_MouseHover(Me, Nothing)
        btnChangePlanningSequence_MouseHover(Me, Nothing)
        btnCreatePlanningSequence_MouseHover(Me, Nothing)
        btnDeletePlanningSequence_MouseHover(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Asks the backend for the variables of the named sequence and rebuilds the grid's table,
    ''' column styles and rows from the XML reply.
    ''' </summary>
    Private Sub UpdateVariables(ByVal iPlanningFunctionName As String)
        ' Ermitteln des Parameter String für die Kommunikation
        Dim vParameter As BExParameter
        vParameter = New BExParameter
        ' Request parameters are serialised by BExParameter.ToString; the reply XML is read from
        ' vSurrogat after the call.
        vParameter.Add("CMD", "GET_PS_VARIABLES")
        vParameter.Add("APPLICATION", "SERVICES")
        vParameter.Add("PLANNING_SEQUENCE_NAME", iPlanningFunctionName)

        Dim vSurrogat As String = Nothing
        Dim vBinDataTyp As Byte() = Nothing
        Dim vBics_Prov_t_message As Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE = Nothing

        Communication.CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(vParameter.ToString, vSurrogat, vBinDataTyp, vBics_Prov_t_message, BExApplication.StatisticInfo)


        ' On an empty reply the grid is emptied and hidden.
        If vSurrogat = "" Then
            dgrVariables.DataSource = Nothing
            dgrVariables.Visible = False
            Return
        End If
        Dim vXmlDocument As New XmlDocument
        vXmlDocument.LoadXml(vSurrogat)

        Dim vPage As New BExDeSer_Page

        ' Only the first PAGE element is deserialised; without one, vPage stays the newly
        ' constructed page.
        Dim vPageNodes As XmlNodeList = vXmlDocument.GetElementsByTagName("PAGE")

        If vPageNodes.Count > 0 Then
            Dim vPageXmlString As String
            vPageXmlString = vPageNodes.Item(0).OuterXml
            Dim vReader As System.Xml.XmlTextReader = _
                     New System.Xml.XmlTextReader(vPageXmlString, XmlNodeType.Element, Nothing)
            Dim vSerializer As System.Xml.Serialization.XmlSerializer = _
                New XmlSerializer(vPage.GetType)
            vPage = vSerializer.Deserialize(vReader)
        End If

        Dim vPSVariableTable As New DataTable
        ' The Help column holds the IOBJNM value that the button column in the grid works with.
        vPSVariableTable.Columns.Add(cColumnVariableName).DataType = GetType(String)
        vPSVariableTable.Columns.Add(cColumnVariableValue).DataType = GetType(String)
        vPSVariableTable.Columns.Add(cColumnVariableText).DataType = GetType(String)
        vPSVariableTable.Columns.Add(cColumnVariableHelp).DataType = GetType(String)

        dgrVariables.DataSource = vPSVariableTable

        ' A new table style is built on every call and replaces the previous one, so repeated
        ' loads do not stack styles.
        Dim vTableStyle As New DataGridTableStyle
        Dim vColumnStyle As DataGridColumnStyle


        vColumnStyle = New DataGridTextBoxColumn
        vColumnStyle.MappingName = cColumnVariableName
        vColumnStyle.HeaderText = BExAddInTexts.VariableName
        vColumnStyle.Width = 120

        vTableStyle.GridColumnStyles.Add(vColumnStyle)

        vColumnStyle = New DataGridTextBoxColumn
        vColumnStyle.MappingName = cColumnVariableText
        vColumnStyle.HeaderText = BExAddInTexts.VariableName
        ' Width 0 keeps the Text column bound to the table but not visible in the grid.
        vColumnStyle.Width = 0

        vTableStyle.GridColumnStyles.Add(vColumnStyle)

        vColumnStyle = New DataGridTextBoxColumn
        vColumnStyle.MappingName = cColumnVariableValue
        vColumnStyle.HeaderText = BExAddInTexts.VariableValue
        vColumnStyle.Width = 120

        vTableStyle.GridColumnStyles.Add(vColumnStyle)

        ' The Help column is drawn by BExDataGridButtonStyle, which gets both the table and the
        ' grid.
        vColumnStyle = New BExDataGridButtonStyle(vPSVariableTable, dgrVariables)
        vColumnStyle.MappingName = cColumnVariableHelp
        vColumnStyle.HeaderText = BExAddInTexts.ValueHelp
        vColumnStyle.Width = 80

        vTableStyle.GridColumnStyles.Add(vColumnStyle)

        dgrVariables.TableStyles.Clear()
        dgrVariables.TableStyles.Add(vTableStyle)

        ' One row per variable definition; Value starts out with the same VTXT as the Text column
        ' and is the cell Finish sends as VAR_VALUE_n.
        For Each vPSVariable As BExDeSer_VariableDefinition In vPage.VariableContainer.Definitions
            Dim vPSVariableRow As DataRow = vPSVariableTable.NewRow
            vPSVariableRow(cColumnVariableName) = vPSVariable.VNAM
            vPSVariableRow(cColumnVariableText) = vPSVariable.VTXT
            vPSVariableRow(cColumnVariableValue) = vPSVariable.VTXT
            vPSVariableRow(cColumnVariableHelp) = vPSVariable.IOBJNM
            vPSVariableTable.Rows.Add(vPSVariableRow)
        Next

        ' The grid is shown and made editable only when at least one variable came back; with
        ' none, its visibility is left as it was.
        If vPSVariableTable.Rows.Count > 0 Then
            dgrVariables.Visible = True
            dgrVariables.ReadOnly = False
        End If

    End Sub

    Private Sub btnAssignPlanningSequence_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAssignPlanningSequence.Click
        ' The wait cursor covers the dialog and the backend call and is reset at the end of the
        ' handler.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim vOSObjectInfo As BExOpenSaveServices.OSObjectInformation = Nothing
        ' A NullReferenceException while reading the dialog's selection is swallowed, leaving
        ' vOSObjectInfo as initialised.
        Try
            vOSObjectInfo = BExHelpWindows.OpenPlanningSequence.SelectedObjectInfo
        Catch vErrNullPointer As NullReferenceException

        End Try

        ' Only a non-empty technical name replaces the current name and description; otherwise the
        ' previous choice is kept.
        If vOSObjectInfo.ObjTechName <> "" Then
            tbxPFuncName.Text = vOSObjectInfo.ObjTechName
            pPlanningSequenceText = vOSObjectInfo.ObjText
        End If

        ' Buttons are adjusted before variables load so the Finish state already reflects the new
        ' name.
        RaiseEvent BExWizStepControl_AdjustButtons()

        ' Variables are loaded for whatever name is in the box, which is the earlier one when
        ' nothing new was picked.
        If tbxPFuncName.Text <> "" Then
            UpdateVariables(tbxPFuncName.Text)
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    Private Sub btnAssignPlanningSequence_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAssignPlanningSequence.MouseHover
        ttpBExPSeqCommand.SetToolTip(btnAssignPlanningSequence, BExAddInTexts.AssignPlanningSequence)

    End Sub

    Private Sub btnChangePlanningSequence_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChangePlanningSequence.Click
        Dim vCmd As BExMenu.CMD.CMDOpenPlanningWorkbench

        ' Opens the workbench with a query naming the sequence in the text box.
        vCmd = New BExMenu.CMD.CMDOpenPlanningWorkbench("?app.objectType=PlanningSequence&app.objectName=" & tbxPFuncName.Text)
        BExMenu.ProcessCMD(vCmd)
        RaiseEvent BExWizStepControl_AdjustButtons()
    End Sub

    Private Sub btnChangePlanningSequence_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChangePlanningSequence.MouseHover
        ttpBExPSeqCommand.SetToolTip(btnChangePlanningSequence, BExAddInTexts.ChangePlanningSequence)

    End Sub

    Private Sub btnCreatePlanningSequence_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreatePlanningSequence.Click
        Dim vCmd As BExMenu.CMD.CMDOpenPlanningWorkbench
        ' Same query as the change button, but percent-encoded: %3F for "?", %3D for "=" and %26
        ' for "&".
        vCmd = New BExMenu.CMD.CMDOpenPlanningWorkbench("%3Fapp.objectType%3DPlanningSequence%26app.objectName%3D" & tbxPFuncName.Text)
        BExMenu.ProcessCMD(vCmd)
        RaiseEvent BExWizStepControl_AdjustButtons()
    End Sub

    Private Sub btnCreatePlanningSequence_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreatePlanningSequence.MouseHover
        ttpBExPSeqCommand.SetToolTip(btnCreatePlanningSequence, BExAddInTexts.CreatePlanningSequence)

    End Sub


    Private Sub btnDeletePlanningSequence_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeletePlanningSequence.Click
        ' Clearing the name makes SupportsFinish return False; the stored description and the grid
        ' are not reset here.
        tbxPFuncName.Text = ""
        RaiseEvent BExWizStepControl_AdjustButtons()
    End Sub

    Private Sub btnDeletePlanningSequence_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeletePlanningSequence.MouseHover
        ttpBExPSeqCommand.SetToolTip(btnDeletePlanningSequence, BExAddInTexts.DeletePlanningSequence)

    End Sub

    Private Sub pDeltaPlanningSettings_CheckedState_Changed(ByVal iValue As Boolean) Handles pDeltaPlanningSettings.CheckedState_Changed
        If iValue Then
            ' The grid is 100 pixels high while the delta box is checked and 163 otherwise;
            ' BringToFront puts it on top of sibling controls in the z-order.
            dgrVariables.Height = 100
        Else
            dgrVariables.Height = 163
        End If
        dgrVariables.BringToFront()
    End Sub

End Class
