''' <summary>
''' Collects four values for a set-status command and hands them back to the host as name/value
''' pairs. The parent step passed to the Friend constructor supplies Application and is the step
''' returned for going back. Each F4 button opens value help for one fixed characteristic, copies a
''' single selected value into its text box, then raises AdjustButtons so the host re-reads
''' SupportsFinish. Finish is offered only once all four boxes are non-empty, and Next is never
''' offered.
''' </summary>
<System.CLSCompliant(False)> _
Public Class BExPlanningStatusCommand
  Inherits System.Windows.Forms.UserControl
  Implements BExWizStepControl

#Region "Events"

  Private Event BExWizStepControl_AdjustButtons As BExWizStepControl.AdjustButtonsEventHandler Implements BExWizStepControl.AdjustButtons

#End Region

#Region "Members"
  ''' <summary>
  ''' Set only by the Friend constructor; Application and LastControl both read it, so an instance
  ''' made through the private constructor alone would leave it Nothing.
  ''' </summary>
  Private pParent As BExWizStepControl

  Public ReadOnly Property Application() As BExExcelApplication Implements BExWizStepControl.Application
    Get
      Return Me.pParent.Application
    End Get
  End Property

#End Region

#Region "Construction and Destruction"
  ''' <summary>
  ''' Init must run after InitializeComponent because it sets texts and tooltips on the
  ''' designer-created controls.
  ''' </summary>
  Private Sub New()
    Me.InitializeComponent()
    Me.Init()
  End Sub
  Friend Sub New(ByVal iParent As BExWizStepControl)

    ' Chaining to the private constructor builds all controls before the parent is stored.
    Me.New()

    Me.pParent = iParent

  End Sub
#End Region

#Region "Methods"
  Public Function Control() As System.Windows.Forms.UserControl _
      Implements BExWizStepControl.Control
    Return Me

  End Function

  ''' <summary>
  ''' eText receives the caption for the action, and the returned array carries the command plus the
  ''' four box values, e.g. CMD=SET_STATUS, PLAN_ID=tbxPlanID.Text and so on.
  ''' </summary>
  Public Function Finish(ByRef eText As String) As dramevel.bi.et.analyzer.api.BExDeSer_ItemProp() _
      Implements BExWizStepControl.Finish
    eText = BExAddInTexts.SetStatus

    ' Dim with upper bound 4 gives five elements, indices 0 through 4, one per pair filled below.
    Dim tDeSer(4) As dramevel.bi.et.analyzer.api.BExDeSer_ItemProp

    tDeSer(0).Name = "CMD"
    tDeSer(0).Value = "SET_STATUS"
    tDeSer(1).Name = "PLAN_ID"
    tDeSer(1).Value = Me.tbxPlanID.Text
    tDeSer(2).Name = "SESSION_ID"
    tDeSer(2).Value = Me.tbxPlanSessionID.Text
    tDeSer(3).Name = "AREA"
    tDeSer(3).Value = Me.tbxAreaOfResponsibility.Text
    tDeSer(4).Name = "STATUS"
    tDeSer(4).Value = Me.tbxStatus.Text

    Finish = tDeSer
  End Function

  Public Function LastControl() As BExWizStepControl Implements BExWizStepControl.LastControl
    LastControl = Me.pParent
  End Function
  Public Function [Next]() As BExWizStepControl Implements BExWizStepControl.Next
    ' Throws unconditionally, which matches SupportsNext always returning False.
    Throw New System.Exception("NotSupported")
  End Function
  Public Function SupportsBack() As Boolean Implements BExWizStepControl.SupportsBack
    SupportsBack = True
  End Function
  Public Function SupportsFinish() As Boolean Implements BExWizStepControl.SupportsFinish
    ' Or, not OrElse, so all four comparisons are evaluated; any single empty box disables Finish,
    ' while a box holding only spaces counts as filled.
    If Me.tbxAreaOfResponsibility.Text = "" _
Or Me.tbxPlanID.Text = "" _
Or Me.tbxPlanSessionID.Text = "" _
Or Me.tbxStatus.Text = "" _
Then
      SupportsFinish = False
    Else
      SupportsFinish = True
    End If
  End Function
  Public Function SupportsNext() As Boolean Implements BExWizStepControl.SupportsNext
    SupportsNext = False
  End Function

#End Region

#Region "Helper Methods"

#Region "Init and Initialisation Methods"

  Private Sub Init()

    Me.InitAccessibility()

    Me.InitTexts()

    Me.InitTooltips()

  End Sub

  Private Sub InitAccessibility()
  End Sub
  Private Sub InitTexts()

    Me.gbxPlanningStatus.Text = BExAddInTexts.SetStatus
    Me.lblAreaOfResponsibility.Text = BExAddInTexts.AreaOfResonsibility
    Me.lblPlanID.Text = BExAddInTexts.PlanID
    Me.lblSessionID.Text = BExAddInTexts.SessionID
    Me.lblStatus.Text = BExAddInTexts.Status

  End Sub

#End Region

#Region "Helpers concerning Tooltips."

  Private Sub InitTooltips()
    ' Calling the hover handlers directly with Nothing as event args assigns every tooltip up
    ' front; the handlers never read their arguments.
    Me.btnF4AreasOfResponsibility_MouseHover(Me, Nothing)
    Me.btnF4PlanID_MouseHover(Me, Nothing)
    Me.btnF4PlanSessionID_MouseHover(Me, Nothing)
    Me.btnF4Status_MouseHover(Me, Nothing)
  End Sub

#End Region

#Region "Techniques for the conveyance of tooltips per control."

  Private Sub btnF4AreasOfResponsibility_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF4AreasOfResponsibility.Click
    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

    Dim tResult() As String
    ' Only a result of exactly one value is copied; Nothing, an empty array or several selections
    ' leave the box as it was.
    tResult = dramevel.bi.et.analyzer.api.BExHelpWindows.ValueHelp("0RSPL_ORG", True, False)
    If Not tResult Is Nothing Then
      If tResult.Length = 1 Then
        Me.tbxAreaOfResponsibility.Text = tResult(0)
      End If
    End If

    ' Raised whether or not a value was taken, so the host always re-checks SupportsFinish after
    ' the help window closes.
    RaiseEvent BExWizStepControl_AdjustButtons()

    System.Windows.Forms.Cursor.Current = Cursors.Default
  End Sub
  Private Sub btnF4AreasOfResponsibility_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF4AreasOfResponsibility.MouseHover
    Me.ttpBExPlanningStatusCommand.SetToolTip(Me.btnF4AreasOfResponsibility, BExAddInTexts.SelectValue)
  End Sub
  Private Sub btnF4PlanID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF4PlanID.Click
    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

    Dim tResult() As String
    ' Same pattern as the area handler, filling the plan ID box.
    tResult = dramevel.bi.et.analyzer.api.BExHelpWindows.ValueHelp("0RSPL_SUBPL", True, False)
    If Not tResult Is Nothing Then
      If tResult.Length = 1 Then
        Me.tbxPlanID.Text = tResult(0)
      End If
    End If

    RaiseEvent BExWizStepControl_AdjustButtons()

    System.Windows.Forms.Cursor.Current = Cursors.Default
  End Sub
  Private Sub btnF4PlanID_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF4PlanID.MouseHover
    Me.ttpBExPlanningStatusCommand.SetToolTip(Me.btnF4PlanID, BExAddInTexts.SelectValue)
  End Sub
  Private Sub btnF4PlanSessionID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF4PlanSessionID.Click
    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

    Dim tResult() As String
    ' Same pattern, filling the session box.
    tResult = dramevel.bi.et.analyzer.api.BExHelpWindows.ValueHelp("0RSPL_PLSES", True, False)
    If Not tResult Is Nothing Then
      If tResult.Length = 1 Then
        Me.tbxPlanSessionID.Text = tResult(0)
      End If
    End If

    RaiseEvent BExWizStepControl_AdjustButtons()

    System.Windows.Forms.Cursor.Current = Cursors.Default
  End Sub
  Private Sub btnF4PlanSessionID_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF4PlanSessionID.MouseHover
    Me.ttpBExPlanningStatusCommand.SetToolTip(Me.btnF4PlanSessionID, BExAddInTexts.SelectValue)
  End Sub
  Private Sub btnF4Status_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF4Status.Click
    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

    Dim tResult() As String
    ' Same pattern, filling the status box, the last field SupportsFinish checks.
    tResult = dramevel.bi.et.analyzer.api.BExHelpWindows.ValueHelp("0RSPL_STAT", True, False)
    If Not tResult Is Nothing Then
      If tResult.Length = 1 Then
        Me.tbxStatus.Text = tResult(0)
      End If
    End If

    RaiseEvent BExWizStepControl_AdjustButtons()

    System.Windows.Forms.Cursor.Current = Cursors.Default
  End Sub
  Private Sub btnF4Status_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF4Status.MouseHover
    ' Re-setting the tooltip on each hover is harmless because SetToolTip replaces the text for
    ' that control.
    Me.ttpBExPlanningStatusCommand.SetToolTip(Me.btnF4Status, BExAddInTexts.SelectValue)
  End Sub

#End Region

#End Region

End Class
