' Provides a wizard step, a user control where the user picks one data-provider specific command
' by radio button and turns that choice into a list of name/value pairs. Finish maps Edit and
' Display to SET_INPUT_MODE commands and Assign to a RESET_DATA_PROVIDER command, each starting
' with DATA_PROVIDER and CMD entries. Filter is the only choice that continues through Next, to a
' BExFilterCommand step. The parent step passed in is kept for going back and for reaching the
' application. Changing a radio button or the query text raises AdjustButtons so the host can ask
' SupportsFinish and SupportsNext again.
Option Strict On
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common

<CLSCompliant(False)> _
Public Class BExDPSpecificCommand
    Implements BExWizStepControl

#Region "Events of Dialog"
    ''' <summary>
    ''' Raised only from uieProperty_Changed; it tells the wizard host to re-evaluate which
    ''' navigation buttons are enabled.
    ''' </summary>
    Private Event BExWizStepControl_AdjustButtons() Implements BExWizStepControl.AdjustButtons

#End Region
#Region "Properties"

    ''' <summary>
    ''' Delegates to the parent step, so every step in the chain reports the application of the
    ''' first step.
    ''' </summary>
    Public ReadOnly Property Application() As BExExcelApplication Implements BExWizStepControl.Application
        Get
            Application = pParent.Application
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Designer setup must run before Init, because Init writes to the designer-created controls;
    ''' this constructor is reachable only through the Friend one.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
        Init()
    End Sub

    ''' <summary>
    ''' The data provider field must be assigned before SetProperties, which reads the field rather
    ''' than its argument.
    ''' </summary>
    Friend Sub New(ByVal iParent As BExWizStepControl, ByVal iDataProvider As BExDataProvider)
        Me.New()
        pParent = iParent
        pDataProvider = iDataProvider
        SetProperties(iDataProvider)
    End Sub

#Region "Interface IBExExcelDialog"
#Region "Methods"

    Public Function Control() As System.Windows.Forms.UserControl Implements BExWizStepControl.Control
        Control = Me
    End Function


    ''' <summary>
    ''' Returns the command pairs for the checked radio button and passes its display label back
    ''' through eText. With Filter checked SupportsFinish is False, so the host reaches the
    ''' exception only when no Finish-capable option is checked.
    ''' </summary>
    Public Function Finish(ByRef eText As String) As BExDeSer_ItemProp() Implements BExWizStepControl.Finish
        If rbAssign.Checked Then
            eText = BExAddInTexts.AssignQueryView
            Finish = GetAssignCMD()
        ElseIf rbDisplay.Checked Then
            eText = BExAddInTexts.Display
            Finish = GetDisplayCMD()
        ElseIf rbEdit.Checked Then
            eText = BExAddInTexts.Edit
            Finish = GetEditCMD()
        Else
            Throw New Exception("Invalid DP specific Command")
        End If
    End Function

    Public Function LastControl() As BExWizStepControl Implements BExWizStepControl.LastControl
        LastControl = pParent
    End Function

    ''' <summary>
    ''' Only Filter leads on; the new step receives this control as its parent so it can return
    ''' here.
    ''' </summary>
    Public Function [Next]() As BExWizStepControl Implements BExWizStepControl.Next
        If rbFilter.Checked Then
            [Next] = New BExFilterCommand(Me, pDataProvider)
        Else
            Throw New Exception("not supported")
        End If
    End Function

    Public Function SupportsBack() As Boolean Implements BExWizStepControl.SupportsBack
        SupportsBack = True
    End Function

    ''' <summary>
    ''' Edit and Display can always finish; Assign needs a query chosen first, shown as non-empty
    ''' text in tbxQuery. For example, Assign with an empty box gives False.
    ''' </summary>
    Public Function SupportsFinish() As Boolean Implements BExWizStepControl.SupportsFinish
        If rbDisplay.Checked Or rbEdit.Checked Then
            SupportsFinish = True
        ElseIf rbAssign.Checked And tbxQuery.Text <> "" Then
            Return True
        Else
            SupportsFinish = False
        End If
    End Function

    Public Function SupportsNext() As Boolean Implements BExWizStepControl.SupportsNext
        If rbFilter.Checked Then
            SupportsNext = True
        Else
            SupportsNext = False
        End If
    End Function

#End Region
#End Region

#Region "Private"
    Private Sub Init()
        InitAccessibility()
        InitTexts()
        InitTooltips()
        InitProperties()
    End Sub
    Private Sub InitAccessibility()
    End Sub
    Private Sub InitTexts()
        gbxDataProviderSpecificCommand.Text = BExAddInTexts.DataProviderSpecificCommand
        rbEdit.Text = BExAddInTexts.Edit
        rbDisplay.Text = BExAddInTexts.Display
        rbAssign.Text = BExAddInTexts.AssignQueryView
        rbFilter.Text = BExAddInTexts.FilterCommand
    End Sub
    Private Sub InitTooltips()
        ' Calls the hover handler directly so the tooltip is registered before the button is ever
        ' hovered.
        btnAssign_MouseHover(Me, Nothing)
    End Sub

    Private Sub InitProperties()
        ' Edit is the default, so a freshly shown step can finish at once; setting it fires
        ' CheckedChanged and thus AdjustButtons.
        rbEdit.Checked = True
    End Sub

#Region "Command Processing"
    ''' <summary>
    ''' Builds DATA_PROVIDER, CMD, RQV and PROFF pairs, then adds object-specific pairs from
    ''' pObjInfo, the object chosen with the Assign button.
    ''' </summary>
    Private Function GetAssignCMD() As BExDeSer_ItemProp()

        Dim theProperty As BExDeSer_ItemProp
        Dim result As New ArrayList

        'Data Provider 
        theProperty.Name = "DATA_PROVIDER"
        theProperty.Value = pDataProvider.Name
        result.Add(theProperty)

        'command type
        theProperty.Name = "CMD"
        theProperty.Value = "RESET_DATA_PROVIDER"
        result.Add(theProperty)

        'REFERENCE
        theProperty.Name = "RQV"
        ' Booleans are encoded as "X" for true and an empty string for false, e.g.
        ' ReferenceQueryView True gives RQV = "X".
        theProperty.Value = CStr(IIf(pDataProvider.ReferenceQueryView, "X", ""))
        result.Add(theProperty)

        'provide offline
        theProperty.Name = "PROFF"
        theProperty.Value = CStr(IIf(pDataProvider.ProvideResultOffline, "X", ""))
        result.Add(theProperty)


        ' Other object types add nothing here, leaving only the four common pairs.
        Select Case pObjInfo.ObjType
            Case BExObjects.BExObjectType.Query
                theProperty.Name = "INFOCUBE"
                theProperty.Value = pObjInfo.ObjTechName
                result.Add(theProperty)

                theProperty.Name = "QUERY"
                ' For a query named Q1 this yields INFOCUBE = "Q1" and QUERY = "!Q1".
                theProperty.Value = "!" + pObjInfo.ObjTechName
                result.Add(theProperty)
            Case BExObjects.BExObjectType.QueryView
                theProperty.Name = "DATA_PROVIDER_ID"
                theProperty.Value = pObjInfo.ObjTechName
                result.Add(theProperty)
            Case BExObjects.BExObjectType.CubeView
                ' For a cube view the attribute key goes into INFOCUBE and the technical name into
                ' QUERY, without the "!" prefix.
                theProperty.Name = "INFOCUBE"
                theProperty.Value = pObjInfo.AttributeKey
                result.Add(theProperty)

                theProperty.Name = "QUERY"
                theProperty.Value = pObjInfo.ObjTechName
                result.Add(theProperty)
        End Select
        Return CType(result.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
    End Function

    ''' <summary>
    ''' Display and Edit send the same SET_INPUT_MODE command and differ only in ACTIVE: empty here,
    ''' "X" in GetEditCMD.
    ''' </summary>
    Private Function GetDisplayCMD() As BExDeSer_ItemProp()
        Dim theProperty As BExDeSer_ItemProp
        Dim result As New ArrayList

        'Data Provider 
        theProperty.Name = "DATA_PROVIDER"
        theProperty.Value = pDataProvider.Name
        result.Add(theProperty)


        'command type
        theProperty.Name = "CMD"
        theProperty.Value = "SET_INPUT_MODE"
        result.Add(theProperty)


        theProperty.Name = "ACTIVE"
        theProperty.Value = ""
        result.Add(theProperty)

        Return CType(result.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
    End Function

    Private Function GetEditCMD() As BExDeSer_ItemProp()
        Dim theProperty As BExDeSer_ItemProp
        Dim result As New ArrayList

        'Data Provider 
        theProperty.Name = "DATA_PROVIDER"
        theProperty.Value = pDataProvider.Name
        result.Add(theProperty)


        'command type
        theProperty.Name = "CMD"
        theProperty.Value = "SET_INPUT_MODE"
        result.Add(theProperty)


        theProperty.Name = "ACTIVE"
        theProperty.Value = "X"
        result.Add(theProperty)

        Return CType(result.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
    End Function

#End Region 'Command Processing

#End Region 'Private

#Region "Member Variables"

    Private pDataProvider As BExDataProvider
    Private pParent As BExWizStepControl
    ''' <summary>
    ''' Set only by btnAssign_Click and read only by GetAssignCMD.
    ''' </summary>
    Private pObjInfo As dramevel.bi.et.BExOpenSaveServices.OSObjectInformation


#End Region

#Region "Set/Get Properties"

    Private Sub SetProperties(ByVal iDataProvider As BExDataProvider)
        tbxDataProvider.Text = pDataProvider.Name
    End Sub

#End Region

#Region "Event Implementations"
    Private Sub btnAssign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAssign.Click
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            ' Opens the query selection dialog; a NullReferenceException from the call chain is
            ' swallowed and pObjInfo keeps its earlier value.
            pObjInfo = BExHelpWindows.OpenQuery(True).SelectedObjectInfo
        Catch nre As NullReferenceException
            'nothing to handle
        End Try
        ' Writing tbxQuery raises TextChanged, which re-enables Finish for Assign through
        ' uieProperty_Changed.
        tbxQuery.Text = pObjInfo.ObjTechName
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub btnAssign_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAssign.MouseHover
        ttpBExDPSpecificCommand.SetToolTip(btnAssign, BExAddInTexts.AssignQueryView)
    End Sub
    ''' <summary>
    ''' One handler for all inputs that affect SupportsFinish or SupportsNext.
    ''' </summary>
    Private Sub uieProperty_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxQuery.TextChanged, rbEdit.CheckedChanged, rbDisplay.CheckedChanged, rbFilter.CheckedChanged, rbAssign.CheckedChanged
        RaiseEvent BExWizStepControl_AdjustButtons()
    End Sub
#End Region
End Class
