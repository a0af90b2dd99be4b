' A last wizard step offering four workbook-level commands. Finish turns the checked option into
' an array of name/value items and returns a display text through eText. The step holds no
' application of its own: Application and LastControl both go to the parent step passed to the
' Friend constructor. Each option change enables the personalized-variable checkbox only for the
' process-variables option, and raises AdjustButtons so the host asks SupportsFinish again.
Imports dramevel.bi.et.analyzer.api

<CLSCompliant(False)> Public Class BExWorkbookSpecificCommand
    Inherits System.Windows.Forms.UserControl
    Implements BExWizStepControl

#Region "Properties"
    ''' <summary>
    ''' Read through the parent on each access, so it reflects whatever the parent currently
    ''' reports.
    ''' </summary>
    Public ReadOnly Property Application() As BExExcelApplication Implements BExWizStepControl.Application
        Get
            Return pParent.Application
        End Get
    End Property
    ''' <summary>
    ''' The step that created this one. It serves as the Back target and as the source of
    ''' Application.
    ''' </summary>
    Private pParent As BExWizStepControl
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Init and the handler call it makes run here, before pParent is assigned.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call. 
        Init()
        '
    End Sub
    Friend Sub New(ByVal iParent As BExWizStepControl)
        Me.New()

        'Set the Properties
        pParent = iParent
        '
    End Sub
    '
#End Region

#Region "ControlInterface"
    '
    Public Function Control() As System.Windows.Forms.UserControl Implements BExWizStepControl.Control
        '
        Return Me
    End Function
    ''' <summary>
    ''' Example: process variables checked with the personalized box ticked gives the
    ''' ProcessVariables text and two items, CMD=SHOW_VARIABLE_SCREEN and PERSONALIZED=X. The final
    ''' Else is reached only when no option is checked, and SupportsFinish returns False in that
    ''' case.
    ''' </summary>
    Public Function Finish(ByRef eText As String) As BExDeSer_ItemProp() Implements BExWizStepControl.Finish
        '
        If rbAllowBExDragDrop.Checked Then
            '
            eText = BExAddInTexts.AllowDragAndDrop
            Return GetAllowBexDragDropCMD()
            '
        ElseIf rbDisableBExDragDrop.Checked Then
            '
            eText = BExAddInTexts.DisableDragAndDrop
            Return GetDisableBexDragDropCMD()
            '
        ElseIf rbProcessVariables.Checked Then
            '
            eText = BExAddInTexts.ProcessVariables
            Return GetProcessVariablesCMD()
            '
        ElseIf rbToggleDragDrop.Checked Then
            '
            eText = BExAddInTexts.ToggleDragAndDropState
            Return GetToggleBexDragDropCMD()
            '
        Else
            '
            Throw New System.Exception("Invalid WB Specific Command")
            '
        End If
        '
    End Function

    Private Event BExWizStepControl_AdjustButtons As BExWizStepControl.AdjustButtonsEventHandler Implements BExWizStepControl.AdjustButtons

    ''' <summary>
    ''' Back returns to the parent step, i.e. the step whose Next created this one.
    ''' </summary>
    Public Function LastControl() As BExWizStepControl Implements BExWizStepControl.LastControl
        Return pParent
    End Function
    ''' <summary>
    ''' Throws because this is the last step and SupportsNext returns False.
    ''' </summary>
    Public Function [Next]() As BExWizStepControl Implements BExWizStepControl.Next
        Throw New System.Exception("Not Supported")
    End Function
    Public Function SupportsBack() As Boolean Implements BExWizStepControl.SupportsBack
        Return True
    End Function
    ''' <summary>
    ''' True whenever one option is checked. InitProperties checks process variables, so Finish
    ''' starts enabled.
    ''' </summary>
    Public Function SupportsFinish() As Boolean Implements BExWizStepControl.SupportsFinish
        Return rbAllowBExDragDrop.Checked Or rbDisableBExDragDrop.Checked Or _
                rbProcessVariables.Checked Or rbToggleDragDrop.Checked
    End Function
    Public Function SupportsNext() As Boolean Implements BExWizStepControl.SupportsNext
        Return False
    End Function
    '
#End Region

#Region "Control"
    '
#Region "Init"
    Private Sub Init()
        '
        InitAccessibility()
        InitTexts()
        InitProperties()
        '
    End Sub
    Private Sub InitAccessibility()
        '
    End Sub

    Private Sub InitTexts()
        '
        gbxWBSpecificCommand.Text = BExAddInTexts.WorkbookSpecificCommand
        cbxWithPersonalizedVariable.Text = BExAddInTexts.DisplayPersonalizedVariables
        rbProcessVariables.Text = BExAddInTexts.ProcessVariables
        rbDisableBExDragDrop.Text = BExAddInTexts.DisableDragAndDrop
        rbAllowBExDragDrop.Text = BExAddInTexts.AllowDragAndDrop
        rbToggleDragDrop.Text = BExAddInTexts.ToggleDragAndDropState
        '
    End Sub
    ''' <summary>
    ''' The handler is called directly because setting Checked raises no CheckedChanged when the
    ''' option is already checked. This makes sure the checkbox state and the buttons are set at
    ''' startup either way.
    ''' </summary>
    Private Sub InitProperties()
        '
        rbProcessVariables.Checked = True
        rb_CheckedChanged(Me, Nothing)
        '
    End Sub
    '
    Private Function GetAllowBexDragDropCMD() As BExDeSer_ItemProp()
        '
        Dim mItems(0) As BExDeSer_ItemProp
        '
        mItems(0).Name = "CMD"
        ' Fields are assigned on the array element without creating an instance, so
        ' BExDeSer_ItemProp is a value type. Dim mItems(0) gives exactly one element.
        mItems(0).Value = "ALLOW_DRAGDROP"

        Return mItems

    End Function
    Private Function GetDisableBexDragDropCMD() As BExDeSer_ItemProp()
        '
        Dim mItems(0) As BExDeSer_ItemProp
        '
        mItems(0).Name = "CMD"
        mItems(0).Value = "DISABLE_DRAGDROP"

        Return mItems

    End Function
    Private Function GetToggleBexDragDropCMD() As BExDeSer_ItemProp()
        '
        Dim mItems(0) As BExDeSer_ItemProp
        '
        mItems(0).Name = "CMD"
        mItems(0).Value = "TOGGLE_DRAGDROP"

        Return mItems

    End Function
    Private Function GetProcessVariablesCMD() As BExDeSer_ItemProp()
        '
        Dim mList As New System.Collections.ArrayList
        ' A structure, so each Add stores a boxed copy. Reusing mItem for the PERSONALIZED entry
        ' leaves the first list entry unchanged.
        Dim mItem As BExDeSer_ItemProp
        '
        mItem.Name = "CMD"
        mItem.Value = "SHOW_VARIABLE_SCREEN"
        '
        mList.Add(mItem)
        '
        If cbxWithPersonalizedVariable.Checked Then
            '
            mItem.Name = "PERSONALIZED"
            ' Added only when the checkbox is ticked. The checkbox is enabled only while this
            ' option is selected.
            mItem.Value = "X"
            '
            mList.Add(mItem)
            '
        End If
        '
        Return CType(mList.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
    End Function
    '
#End Region

#Region "EventHandlers"

    ''' <summary>
    ''' One handler serves all four options. It runs for the button that becomes unchecked as well
    ''' as for the one that becomes checked, so one switch can raise AdjustButtons twice.
    ''' </summary>
    Private Sub rb_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbProcessVariables.CheckedChanged, _
                 rbToggleDragDrop.CheckedChanged, rbAllowBExDragDrop.CheckedChanged, rbDisableBExDragDrop.CheckedChanged
        '
        If rbProcessVariables.Checked = True Then
            ' The personalized-variable flag only affects GetProcessVariablesCMD, so it is
            ' disabled for the other commands.
            cbxWithPersonalizedVariable.Enabled = True
        Else
            cbxWithPersonalizedVariable.Enabled = False
        End If

        RaiseEvent BExWizStepControl_AdjustButtons()
        '
    End Sub

#End Region

#End Region

End Class
