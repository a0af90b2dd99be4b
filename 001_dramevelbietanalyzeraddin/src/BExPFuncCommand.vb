' Provides the wizard step that builds a command to execute a planning function. The user picks a
' function by name, optionally a data provider whose selections apply, and delta-processing
' options, and can fill in the function's variables in a grid loaded from the server. The public
' constructor takes the parent step, and the parent supplies the Excel application. Finish turns
' the controls' state into an ordered list of name/value items led by CMD. The step has no Next
' step, and Finish is offered only once a function name is entered.
Imports dramevel.bi.et.analyzer.api

<CLSCompliant(False)> _
Public Class BExPFuncCommand
    Inherits System.Windows.Forms.UserControl
    Implements BExWizStepControl

#Region "Property Constants"

    ''' <summary>
    ''' These names are the column names of the variable table and the mapping names of the grid
    ''' column styles, so UpdateVariables and Finish depend on them matching.
    ''' </summary>
    Public Const cColumnVariableName As String = "Name"
    Public Const cColumnVariableText As String = "Text"
    Public Const cColumnVariableValue As String = "Value"
    Public Const cColumnVariableHelp As String = "Help"

#End Region

#Region "Windows Form Designer generated code"

    ''' <summary>
    ''' Raised after each button action so the hosting wizard can query SupportsFinish, SupportsNext
    ''' and SupportsBack again and enable its buttons.
    ''' </summary>
    Private Event BExWizStepControl_AdjustButtons As BExWizStepControl.AdjustButtonsEventHandler Implements BExWizStepControl.AdjustButtons

#End Region

#Region "Member Variables"

    ''' <summary>
    ''' Set only by the Friend constructor; it supplies Application and is returned by LastControl
    ''' as the step to go back to.
    ''' </summary>
    Private pParent As BExWizStepControl

#End Region

    Public ReadOnly Property Application() As BExExcelApplication Implements BExWizStepControl.Application
        Get
            Return pParent.Application()
        End Get
    End Property

    Dim pPlanningFunctionText As String
    ''' <summary>
    ''' If pPlanningFunctionText is not initialized,uses tbxPlanningFunctionName.text
    ''' </summary>
    ''' <value>The planning function text.</value>
    ''' <returns>name of the planning function</returns>
    Private ReadOnly Property PlanningFunctionText() As String
        Get
            ' The display text comes from the object chosen in the assign dialog; until one is
            ' chosen, the technical name in the text box is used as the text.
            If pPlanningFunctionText = "" Then
                Return tbxPlanningFunctionName.Text
            Else
                Return pPlanningFunctionText
            End If
        End Get
    End Property

#Region "Constructors and Destructors"

    ''' <summary>
    ''' Private, so instances come only from the Friend constructor, which also sets the parent that
    ''' SetProperties and Application read.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Init()

    End Sub

    Friend Sub New(ByVal iParent As BExWizStepControl)
        Me.New()
        pParent = iParent
        ' Runs after pParent is assigned because it reads the application through the parent.
        SetProperties()
    End Sub

    Private Sub SetProperties()
        ' With no active data provider the display is set up with an empty provider name.
        Dim lDataProviderName As String = ""
        If Not pParent.Application.ActiveDataProvider Is Nothing Then
            lDataProviderName = pParent.Application.ActiveDataProvider.Name
        End If
        pDataProviderDisplay.SetProperties(pParent.Application, lDataProviderName)
    End Sub
#End Region

#Region "Public Methods"
    Public Function Control() As System.Windows.Forms.UserControl Implements BExWizStepControl.Control
        Return Me
    End Function

    ''' <summary>
    ''' Items are appended in a fixed order: CMD, PLANNING_FUNCTION_NAME, then the optional data
    ''' provider, delta options and variable pairs; eText returns the function's display text to the
    ''' caller.
    ''' </summary>
    Public Function Finish(ByRef eText As String) As BExDeSer_ItemProp() Implements BExWizStepControl.Finish
        Dim lItemProp As BExDeSer_ItemProp
        Dim lvalues As New ArrayList()

        'set Text to Planning Function Name
        eText = PlanningFunctionText

        'Execute Planning Function
        lItemProp.Name = "CMD"
        lItemProp.Value = "EXECUTE_PLANNING_FUNCTION"
        lvalues.Add(lItemProp)

        ' Planning Function Name
        lItemProp.Name = "PLANNING_FUNCTION_NAME"
        lItemProp.Value = tbxPlanningFunctionName.Text
        lvalues.Add(lItemProp)

        ' Data Provider
        If Not pDataProviderDisplay.DataProviderName Is Nothing Then
            lItemProp.Name = "DATA_PROVIDER_FILTER"
            lItemProp.Value = pDataProviderDisplay.DataProviderName
            lvalues.Add(lItemProp)
        End If

        ' Process Changed Data
        If pDeltaPlanningSettings.cbxProcessChangedData.Checked Then
            lItemProp.Name = "PROCESS_CHANGED_DATA"
            lItemProp.Value = "X"
            lvalues.Add(lItemProp)

            ' The aggregation level is sent only when changed-data processing is on, its own box
            ' is checked and the level text is not empty.
            If pDeltaPlanningSettings.cbxSpecifyAggregationLevel.Checked AndAlso pDeltaPlanningSettings.tbxAggregationLevel.Text <> "" Then
                ' Aggregation Level
                lItemProp.Name = "AGGREGATION_LEVEL"
                lItemProp.Value = pDeltaPlanningSettings.tbxAggregationLevel.Text
                lvalues.Add(lItemProp)
            End If
        End If

        'PFUN start
        Dim lDataTable As DataTable = CType(dgrVariables.DataSource, DataTable)
        ' cnt starts at 0 and is raised before use, so numbering starts at 1; two grid rows give
        ' VAR_NAME_1, VAR_VALUE_1, VAR_NAME_2, VAR_VALUE_2.
        Dim cnt As Integer
        ' With no table bound to the grid, no variable items are written.
        If Not lDataTable Is Nothing Then
            For Each lDataRow As DataRow In lDataTable.Rows
                cnt += 1
                lItemProp.Name = "VAR_NAME_" & cnt.ToString()
                lItemProp.Value = lDataRow(cColumnVariableName).ToString()
                lvalues.Add(lItemProp)

                lItemProp.Name = "VAR_VALUE_" & cnt.ToString()
                lItemProp.Value = lDataRow(cColumnVariableValue).ToString()
                lvalues.Add(lItemProp)
            Next

        End If

        'PFUN end
        Return CType(lvalues.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
    End Function

    Public Function LastControl() As BExWizStepControl Implements BExWizStepControl.LastControl
        Return pParent
    End Function

    Public Function [Next]() As BExWizStepControl Implements BExWizStepControl.Next
        ' SupportsNext returns False, so this is a final step and the wizard has no reason to call
        ' Next; a call throws.
        Throw New Exception("Not Supported")
    End Function

    Public Function SupportsBack() As Boolean Implements BExWizStepControl.SupportsBack
        Return True
    End Function

    Public Function SupportsFinish() As Boolean Implements BExWizStepControl.SupportsFinish
        ' Finish is offered only when a function name is present; AdjustButtons makes the wizard
        ' ask again after the name changes.
        If tbxPlanningFunctionName.Text <> "" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function SupportsNext() As Boolean Implements BExWizStepControl.SupportsNext
        Return False
    End Function

#End Region

#Region "Private Methods"

    Private Sub Init()
        InitAccessibility()

        InitTexts()
        InitProperties()
    End Sub

    ' Localized Accessibility Infos
    Private Sub InitAccessibility()

    End Sub

    ' Initialize Default Properties
    Private Sub InitProperties()

        ' The grid stays hidden until UpdateVariables loads at least one variable.
        dgrVariables.Visible = False

        ' The check ignores case and only looks at the prefix, so both http and https workbench
        ' URLs keep the create and change buttons enabled.
        If Not Communication.BExURLServices.PlanningWorkbenchUrl.ToLower.StartsWith("http") Then
            btnCreatePlanningFunction.Enabled = False
            btnChangePlanningFunction.Enabled = False
        End If


        ' When delta processing is not active, the settings panel is hidden and the grid height
        ' becomes its bottom minus the panel's top minus 5; with a bottom of 300 and a panel top
        ' of 100 the height is 195.
        If Not BExUtil.isActiveANA_PROCESS_DELTAS Then
            pDeltaPlanningSettings.Visible = False
            dgrVariables.Height = dgrVariables.Bottom - pDeltaPlanningSettings.Top - 5
        End If
    End Sub

    ' Initialize Localized Texts
    Private Sub InitTexts()
        gbxPlanningFunctionCommand.Text = BExAddInTexts.ExecutePlanningFunction
        lblPlaningFunctionName.Text = BExAddInTexts.PlanningFunctionName

        pDataProviderDisplay.DataProviderLabel = BExAddInTexts.TakeSelectionsFromDataProvider

    End Sub

    ''' <summary>
    ''' Registers and initiates tooltips for buttons
    ''' </summary>
    Private Sub InitTooltips()
        ' Calling the hover handlers directly registers every button tooltip at once instead of on
        ' the first hover.
        btnAssignPlanningFunction_MouseHover(Me, Nothing)
        btnChangePlanningFunction_MouseHover(Me, Nothing)
        btnCreatePlanningFunction_MouseHover(Me, Nothing)
        btnDeletePlanningFunction_MouseHover(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Asks the server for the variables of the named function and rebuilds the grid from the
    ''' reply.
    ''' </summary>
    Private Sub UpdateVariables(ByVal iPlanningFunctionName As String)
        'PFUN+
        Dim lParameters As New BExParameter
        lParameters.Add("CMD", "GET_PF_VARIABLES")
        lParameters.Add("APPLICATION", "SERVICES")
        lParameters.Add("PLANNING_FUNCTION_NAME", iPlanningFunctionName)
        Dim lMessage As String = Nothing
        Dim lDataMemberResult() As Byte = Nothing
        Dim lDBError As Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE = Nothing

        ' The request is the parameter list as one string; the reply XML arrives in lMessage.
        Communication.CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParameters.ToString, lMessage, _
        lDataMemberResult, lDBError, BExApplication.StatisticInfo)

        ' With no reply the grid is emptied and hidden.
        If lMessage = "" Then
            dgrVariables.DataSource = Nothing
            dgrVariables.Visible = False
            Exit Sub
        End If

        Dim lxmlDoc As New System.Xml.XmlDocument
        ' The reply must be well-formed XML, or LoadXml throws.
        lxmlDoc.LoadXml(lMessage)

        Dim lPanel As New BExDeSer_Page
        Dim lNodeList As Xml.XmlNodeList = lxmlDoc.GetElementsByTagName("PAGE")
        ' Only the first PAGE element is deserialized; without one, lPanel stays a freshly
        ' constructed page.
        If lNodeList.Count > 0 Then
            Dim lXmlString As String = lNodeList.Item(0).OuterXml
            Dim reader As New Xml.XmlTextReader(lXmlString, Xml.XmlNodeType.Element, Nothing)
            Dim s As New Xml.Serialization.XmlSerializer(lPanel.GetType)
            lPanel = CType(s.Deserialize(reader), BExDeSer_Page)
        End If

        ' Each grid row keeps name, value, text and the value-help info object, all as strings.
        Dim lTable As New DataTable
        lTable.Columns.Add(cColumnVariableName).DataType = GetType(String)
        lTable.Columns.Add(cColumnVariableValue).DataType = GetType(String)
        lTable.Columns.Add(cColumnVariableText).DataType = GetType(String)
        lTable.Columns.Add(cColumnVariableHelp).DataType = GetType(String)
        dgrVariables.DataSource = lTable

        Dim lStyle As DataGridTableStyle
        'Customize each table the same way.
        lStyle = New DataGridTableStyle
        Dim lColumnStyle As DataGridColumnStyle

        lColumnStyle = New DataGridTextBoxColumn
        CType(lColumnStyle, DataGridTextBoxColumn).MappingName = cColumnVariableName
        lColumnStyle.HeaderText = BExAddInTexts.VariableName
        lColumnStyle.Width = 120
        lStyle.GridColumnStyles.Add(lColumnStyle)

        lColumnStyle = New DataGridTextBoxColumn
        CType(lColumnStyle, DataGridTextBoxColumn).MappingName = cColumnVariableText
        lColumnStyle.HeaderText = BExAddInTexts.VariableName
        ' A width of 0 keeps the text column in the style but out of view.
        lColumnStyle.Width = 0
        lStyle.GridColumnStyles.Add(lColumnStyle)

        lColumnStyle = New DataGridTextBoxColumn
        CType(lColumnStyle, DataGridTextBoxColumn).MappingName = cColumnVariableValue
        lColumnStyle.HeaderText = BExAddInTexts.VariableValue
        lColumnStyle.Width = 120
        lStyle.GridColumnStyles.Add(lColumnStyle)

        ' The value-help column is a button column that is given the table and the grid it works
        ' on.
        lColumnStyle = New BExDataGridButtonStyle(lTable, CType(dgrVariables, DataGrid))
        CType(lColumnStyle, BExDataGridButtonStyle).MappingName = cColumnVariableHelp
        lColumnStyle.HeaderText = BExAddInTexts.ValueHelp
        lColumnStyle.Width = 80
        lStyle.GridColumnStyles.Add(lColumnStyle)


        dgrVariables.TableStyles.Add(lStyle)

        ' One row is added per variable definition of the deserialized page; VNAM becomes the name
        ' sent by Finish and IOBJNM feeds the help column.
        For Each lVarDef As dramevel.bi.et.analyzer.api.variables.BExDeSer_VariableDefinition In lPanel.VariableContainer.Definitions
            Dim lNewRow As DataRow = lTable.NewRow()
            lNewRow(cColumnVariableName) = lVarDef.VNAM
            lNewRow(cColumnVariableText) = lVarDef.VTXT
            lNewRow(cColumnVariableValue) = lVarDef.VTXT
            lNewRow(cColumnVariableHelp) = lVarDef.IOBJNM
            lTable.Rows.Add(lNewRow)
        Next

        ' The grid is shown and made editable only when the function has variables; otherwise it
        ' keeps its earlier visibility.
        If lTable.Rows.Count > 0 Then
            dgrVariables.Visible = True
            dgrVariables.ReadOnly = False

        End If

    End Sub

#End Region

#Region "Event Handlers"


    Private Sub btnAssignPlanningFunction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAssignPlanningFunction.Click
        ' A wait cursor is shown while the selection dialog and the server request run, and the
        ' default cursor is restored at the end.
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim lObjectInfo As New BExOpenSaveServices.OSObjectInformation

        Try
            ' A NullReferenceException from the dialog lookup is swallowed, leaving lObjectInfo as
            ' a new instance.
            lObjectInfo = BExHelpWindows.OpenPlanningFunction.SelectedObjectInfo
        Catch ex As NullReferenceException
            ' do nothing
        End Try

        ' The name and text change only when an object with a technical name was chosen; otherwise
        ' the previous name stays.
        If lObjectInfo.ObjTechName <> "" Then
            tbxPlanningFunctionName.Text = lObjectInfo.ObjTechName
            ' Patch
            pPlanningFunctionText = lObjectInfo.ObjText
        End If
        RaiseEvent BExWizStepControl_AdjustButtons()


        If tbxPlanningFunctionName.Text <> "" Then
            ' Variables are loaded only for a non-empty name, so an empty text box leaves the grid
            ' as it was.
            UpdateVariables(tbxPlanningFunctionName.Text)
        End If

        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub btnAssignPlanningFunction_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAssignPlanningFunction.MouseHover
        ttpBExPFuncCommand.SetToolTip(btnAssignPlanningFunction, BExAddInTexts.AssignPlanningFunction)
    End Sub

    Private Sub btnChangePlanningFunction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChangePlanningFunction.Click
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' The argument is a percent-encoded query (%3F is ?, %3D is =, %26 is &) that opens the
        ' workbench on this function; the name is appended without encoding.
        Dim lCMD As New BExMenu.CMD.CMDOpenPlanningWorkbench("%3Fapp.objectType%3DPlanningFunction%26app.objectName%3D" & tbxPlanningFunctionName.Text)
        BExMenu.ProcessCMD(lCMD)
        RaiseEvent BExWizStepControl_AdjustButtons()
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub btnChangePlanningFunction_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChangePlanningFunction.MouseHover
        ttpBExPFuncCommand.SetToolTip(btnChangePlanningFunction, BExAddInTexts.ChangePlanningFunction)
    End Sub

    Private Sub btnCreatePlanningFunction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreatePlanningFunction.Click
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' The same query without an object name opens the workbench to create a new planning
        ' function.
        Dim lCMD As New BExMenu.CMD.CMDOpenPlanningWorkbench("%3Fapp.objectType%3DPlanningFunction")
        BExMenu.ProcessCMD(lCMD)
        RaiseEvent BExWizStepControl_AdjustButtons()
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub btnCreatePlanningFunction_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreatePlanningFunction.MouseHover
        ttpBExPFuncCommand.SetToolTip(btnCreatePlanningFunction, BExAddInTexts.CreatePlanningFunction)
    End Sub

    Private Sub btnDeletePlanningFunction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeletePlanningFunction.Click
        ' Clearing the name makes SupportsFinish return False once the wizard reacts to
        ' AdjustButtons.
        tbxPlanningFunctionName.Text = ""
        dgrVariables.Visible = False
        RaiseEvent BExWizStepControl_AdjustButtons()
    End Sub

    Private Sub btnDeletePlanningFunction_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeletePlanningFunction.MouseHover
        ttpBExPFuncCommand.SetToolTip(btnDeletePlanningFunction, BExAddInTexts.DeletePlanningFunction)
    End Sub
    Private Sub pDeltaPlanningSettings_CheckedState_Changed(ByVal iValue As Boolean) Handles pDeltaPlanningSettings.CheckedState_Changed
        If iValue Then
            ' The grid is shorter while changed-data processing is checked, which leaves room for
            ' the expanded delta settings; BringToFront keeps it drawn above any overlap.
            dgrVariables.Height = 140
        Else
            dgrVariables.Height = 195
        End If
        dgrVariables.BringToFront()
    End Sub
#End Region

End Class
