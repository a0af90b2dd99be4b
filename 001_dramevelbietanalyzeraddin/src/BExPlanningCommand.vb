' A wizard step in which the user picks a planning command with radio buttons. For Save, Transfer
' Values, Reset Area or Refresh, Finish returns a one-element property array named "CMD", and it
' passes the matching display text back through eText. For a planning function or sequence, Next
' builds the follow-up step and hands it this control as its parent. Application and LastControl
' both come from the parent passed to the Friend constructor. Radio changes raise AdjustButtons so
' the host can ask SupportsNext and SupportsFinish again.
Imports dramevel.bi.et.analyzer.api
Imports sapdis.undev

<CLSCompliant(False)> _
Partial Public Class BExPlanningCommand
    Inherits UserControl
    Implements BExWizStepControl
#Region "Members"
    ''' <summary>
    ''' Parent wizard step, set only by the Friend constructor; Application reads through it, and
    ''' LastControl returns it for the Back button.
    ''' </summary>
    Private pParent As BExWizStepControl
#End Region


#Region "Properties"
    Public ReadOnly Property Application() As BExExcelApplication Implements dramevel.bi.et.analyzer.addin.BExWizStepControl.Application
        Get
            ' Reads the application from the parent step; a control built through the private
            ' constructor alone has no parent here, so this would fail.
            Return pParent.Application
        End Get
    End Property
#End Region

#Region "Construction and Destruction"
    ''' <summary>
    ''' Private, so outside callers must use the Friend overload that supplies a parent; Init runs
    ''' after the designer controls exist, because it writes to them.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        'das ist für den Windows Form-Designer erforderlich
        InitializeComponent()

        Init()
    End Sub

    Friend Sub New(ByVal iParent As BExWizStepControl)
        ' Me.New runs first, so the texts and the default Save selection are already set before
        ' pParent is assigned.
        Me.New()
        pParent = iParent
    End Sub
#End Region

#Region "BExWizStepControl"
    Public Function Control() As System.Windows.Forms.UserControl Implements dramevel.bi.et.analyzer.addin.BExWizStepControl.Control
        Return Me
    End Function

    ''' <summary>
    ''' The eText values match the radio captions from InitTexts; for example, rbRefresh checked
    ''' gives eText Refresh and {Name "CMD", Value "REFRESH_AREA"}, while function or sequence
    ''' selections reach the Throw.
    ''' </summary>
    Public Function Finish(ByRef eText As String) As dramevel.bi.et.analyzer.api.BExDeSer_ItemProp() Implements dramevel.bi.et.analyzer.addin.BExWizStepControl.Finish
        If rbSave.Checked Then
            eText = BExAddInTexts.Save
            Return GetSaveCMD()
        ElseIf rbCheck.Checked Then
            eText = BExAddInTexts.TransferValues
            Return GetTransferCMD()
        ElseIf rbResetArea.Checked Then
            eText = BExAddInTexts.ResetArea
            Return GetResetAreaCMD()
        ElseIf rbRefresh.Checked Then
            eText = BExAddInTexts.Refresh
            Return GetRefreshCMD()
        Else
            Throw New Exception("Not Supported")
        End If
    End Function

    Public Function LastControl() As dramevel.bi.et.analyzer.addin.BExWizStepControl Implements dramevel.bi.et.analyzer.addin.BExWizStepControl.LastControl
        Return pParent
    End Function

    ''' <summary>
    ''' Builds a new step on each call and passes Me, so that step's Back and Application lead back
    ''' here.
    ''' </summary>
    Public Function [Next]() As dramevel.bi.et.analyzer.addin.BExWizStepControl Implements dramevel.bi.et.analyzer.addin.BExWizStepControl.Next
        If rbFunction.Checked Then
            Return New BExPFuncCommand(Me)
        ElseIf rbSequence.Checked Then
            Return New BExPSeqCommand(Me)
        Else
            If rbSave.Checked Then
                Throw New Exception("Not Supported")
            Else
                Throw New Exception("Not Supported")
            End If
        End If
    End Function

    Public Function SupportsBack() As Boolean Implements dramevel.bi.et.analyzer.addin.BExWizStepControl.SupportsBack
        Return True
    End Function

    ''' <summary>
    ''' Radio buttons in one group exclude each other, so at most one branch applies; ret stays
    ''' False when nothing is checked.
    ''' </summary>
    Public Function SupportsFinish() As Boolean Implements dramevel.bi.et.analyzer.addin.BExWizStepControl.SupportsFinish
        Dim ret As Boolean
        If rbCheck.Checked Or rbSave.Checked Or rbResetArea.Checked Or rbRefresh.Checked Then
            ret = True
        ElseIf rbFunction.Checked Or rbSequence.Checked Then
            ret = False
        End If
        Return ret
    End Function

    Public Function SupportsNext() As Boolean Implements dramevel.bi.et.analyzer.addin.BExWizStepControl.SupportsNext
        Dim ret As Boolean
        ' Refresh and Reset Area match neither branch, so ret keeps its default False for them.
        If rbCheck.Checked Or rbSave.Checked Then
            ret = False
        ElseIf rbFunction.Checked Or rbSequence.Checked Then
            ret = True
        End If
        Return ret
    End Function

    ''' <summary>
    ''' The host subscribes through the BExWizStepControl interface, because the event itself is
    ''' Private.
    ''' </summary>
    Private Event BExWizStepControl_AdjustButtons As BExWizStepControl.AdjustButtonsEventHandler Implements dramevel.bi.et.analyzer.addin.BExWizStepControl.AdjustButtons
#End Region

#Region "Initialization"
    Private Sub Init()
        InitAccessibility()
        InitTexts()
        InitProperties()
    End Sub

    Private Sub InitAccessibility()

    End Sub

    Private Sub InitTexts()
        gbxPlanningCommand.Text = BExAddInTexts.PlanningSpecificCommand
        rbSave.Text = BExAddInTexts.Save
        rbCheck.Text = BExAddInTexts.TransferValues
        rbFunction.Text = BExAddInTexts.ExecutePlanningFunction
        rbSequence.Text = BExAddInTexts.ExecutePlanningSequence
        rbRefresh.Text = BExAddInTexts.Refresh
        rbResetArea.Text = BExAddInTexts.ResetArea
    End Sub

    Private Sub InitProperties()
        ' Gives Finish a valid choice as soon as the step is first shown.
        rbSave.Checked = True
    End Sub
#End Region

#Region "Logic"
    Private Function GetSaveCMD() As dramevel.bi.et.analyzer.api.BExDeSer_ItemProp()
        ' Dim prop(0) declares upper bound 0, giving one element; the other Get*CMD functions have
        ' the same shape and differ only in Value.
        Dim prop(0) As BExDeSer_ItemProp
        prop(0).Name = "CMD"
        prop(0).Value = "SAVE_AREA"
        Return prop
    End Function

    Private Function GetTransferCMD() As dramevel.bi.et.analyzer.api.BExDeSer_ItemProp()
        Dim prop(0) As BExDeSer_ItemProp
        prop(0).Name = "CMD"
        prop(0).Value = "VALUE_CHECK"
        Return prop
    End Function

    Private Function GetRefreshCMD() As dramevel.bi.et.analyzer.api.BExDeSer_ItemProp()
        Dim prop(0) As BExDeSer_ItemProp
        prop(0).Name = "CMD"
        prop(0).Value = "REFRESH_AREA"
        Return prop
    End Function

    Private Function GetResetAreaCMD() As dramevel.bi.et.analyzer.api.BExDeSer_ItemProp()
        Dim prop(0) As BExDeSer_ItemProp
        prop(0).Name = "CMD"
        prop(0).Value = "RESET_AREA"
        Return prop
    End Function

    ''' <summary>
    ''' WinForms raises CheckedChanged on both the button being cleared and the one being checked,
    ''' so a single switch notifies the host twice.
    ''' </summary>
    Private Sub rb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbFunction.CheckedChanged, rbSequence.CheckedChanged, rbCheck.CheckedChanged, rbSave.CheckedChanged
        RaiseEvent BExWizStepControl_AdjustButtons()
    End Sub

#End Region

    ''' <summary>
    ''' Raises the same AdjustButtons notification as rb_CheckedChanged.
    ''' </summary>
    Private Sub rbSetStatus_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent BExWizStepControl_AdjustButtons()
    End Sub
End Class
