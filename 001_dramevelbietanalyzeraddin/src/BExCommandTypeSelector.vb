Imports dramevel.bi.et.common

<System.CLSCompliant(False)> _
Public Class BExCommandTypeSelector
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the wizard step currently on screen. Because it is declared WithEvents, reassigning it
    ''' on Back or Next moves the AdjustButtons handler to the new step.
    ''' </summary>
    Friend WithEvents pSelectCommandType As BExWizStepControl
    Private pItem As BExItemButton
    Public Description As String

    ''' <summary>
    ''' Private, so callers must use the item constructor. It runs the designer setup and the texts
    ''' before any step exists.
    ''' </summary>
    Private Sub New()
        MyBase.New()
        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        'Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.
        Init()
    End Sub

    ''' <summary>
    ''' Builds the first step for the item's application and places it exactly over pnlFrame's
    ''' bounds. It then hides pnlFrame, so the designer panel only marks the area the steps fill.
    ''' </summary>
    Friend Sub New(ByVal iItem As BExItemButton)
        Me.New()
        Me.pItem = iItem
        Dim pStepControl As BExSelectCommandType = New BExSelectCommandType(pItem.Application)
        pStepControl.Size = pnlFrame.Size
        pStepControl.Location = pnlFrame.Location
        pStepControl.Visible = True
        pStepControl.Parent = Me
        Me.pSelectCommandType = pStepControl
        pStepControl.Select()
        pSelectCommandType_AdjustButtons()
        pnlFrame.Visible = False
    End Sub

    Private Sub Init()
        InitAccessibility()
        InitTexts()
    End Sub

    Private Sub InitAccessibility()
    End Sub

    Private Sub InitTexts()
        Me.Text = BExAddInTexts.SelectCommandType
        btnBack.Text = "<- " & BExAddInTexts.BackWizard
        btnNext.Text = BExAddInTexts.Next & " ->"
        btnFinish.Text = BExAddInTexts.Finish
        btnCancel.Text = BExAddInTexts.Cancel
    End Sub

    ''' <summary>
    ''' Mirrors btnNext_Click with LastControl in place of Next. The new step copies location and
    ''' size from the old one before the reference is swapped, so every step keeps the first step's
    ''' bounds.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        pSelectCommandType.Control.Visible = False
        Dim pStepControl As BExWizStepControl = pSelectCommandType.LastControl
        pStepControl.Control.Location = pSelectCommandType.Control.Location
        pStepControl.Control.Size = pSelectCommandType.Control.Size
        pStepControl.Control.Visible = True
        pStepControl.Control.Parent = Me
        pSelectCommandType = pStepControl
        pStepControl.Control.Focus()
        pSelectCommandType_AdjustButtons()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Clearing Tag tells the caller that no result exists when the dialog is cancelled.
        Me.Tag = Nothing
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFinish.Click
        ' The finished step builds the result from Description and leaves it in Tag for the
        ' caller. Setting DialogResult to OK closes a form shown with ShowDialog, so no Close call
        ' is needed here.
        Me.Tag = pSelectCommandType.Finish(Description)
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        pSelectCommandType.Control.Visible = False
        ' The current step decides which step follows. The hidden current step stays reachable
        ' through the new step's LastControl.
        Dim pStepControl As BExWizStepControl = pSelectCommandType.Next()
        pStepControl.Control.Location = pSelectCommandType.Control.Location
        pStepControl.Control.Size = pSelectCommandType.Control.Size
        pStepControl.Control.Visible = True
        pStepControl.Control.Parent = Me
        pSelectCommandType = pStepControl
        pStepControl.Control.Focus()
        pSelectCommandType_AdjustButtons()
    End Sub

    ''' <summary>
    ''' Runs after every step swap and whenever the step raises AdjustButtons. Enter is bound to the
    ''' first enabled button in the order Next, Finish, Back, Cancel. For example, with Next
    ''' disabled and Finish and Back enabled, Enter triggers Finish.
    ''' </summary>
    Private Sub pSelectCommandType_AdjustButtons() Handles pSelectCommandType.AdjustButtons
        btnBack.Enabled = pSelectCommandType.SupportsBack()
        btnNext.Enabled = pSelectCommandType.SupportsNext()
        btnFinish.Enabled = pSelectCommandType.SupportsFinish()
        If btnNext.Enabled = True Then
            AcceptButton = btnNext
        ElseIf btnFinish.Enabled = True Then
            AcceptButton = btnFinish
        ElseIf btnBack.Enabled = True Then
            AcceptButton = btnBack
        Else
            AcceptButton = btnCancel
        End If
    End Sub


End Class

Friend NotInheritable Class BExDataGridButton
    Inherits System.Windows.Forms.Button

    Public isInEditOrNavigateMode As Boolean
    Public Sub New()
        MyBase.new()
        ' New buttons start in edit-or-navigate mode. Only callers change this flag.
        isInEditOrNavigateMode = True
        Me.ImageList = BExSharedImageList.SmallImageList
        Me.ImageIndex = 14
    End Sub
    ''' <summary>
    ''' Paints the button synchronously through its own Paint handlers, using a temporary Graphics
    ''' that is disposed afterwards. The clip rectangle takes its origin from Left and Top, the
    ''' button's position within its parent.
    ''' </summary>
    Public Sub RaisePaint()
        Dim ClipRect As Rectangle
        ClipRect.X = Me.Left
        ClipRect.Y = Me.Top
        ClipRect.Height = Me.Height
        ClipRect.Width = Me.Width
        Using g As Graphics = Me.CreateGraphics()
            Me.InvokePaint(Me, New PaintEventArgs(g, ClipRect))
        End Using
    End Sub

End Class

Friend NotInheritable Class BExDataGridComboButton
    Inherits System.Windows.Forms.ComboBox
    Public isInEditOrNavigateMode As Boolean

    Public Sub New()
        MyBase.new()
        isInEditOrNavigateMode = True
    End Sub

    ''' <summary>
    ''' Works like the button's RaisePaint, forcing an immediate repaint of the combo box with a
    ''' clip rectangle built from its position and size in the parent.
    ''' </summary>
    Public Sub RaisePaint()
        Dim ClipRect As Rectangle
        ClipRect.X = Me.Left
        ClipRect.Y = Me.Top
        ClipRect.Height = Me.Height
        ClipRect.Width = Me.Width
        Using g As Graphics = Me.CreateGraphics()
            Me.InvokePaint(Me, New PaintEventArgs(g, ClipRect))
        End Using
    End Sub

    ''' <summary>
    ''' Both overrides only pass through to the ComboBox base behaviour and add nothing of their
    ''' own.
    ''' </summary>
    Protected Overrides Sub RefreshItem(ByVal iIndex As Integer)
        MyBase.RefreshItem(iIndex)
    End Sub

    Protected Overrides Sub SetItemsCore(ByVal iItems As System.Collections.IList)
        MyBase.SetItemsCore(iItems)
    End Sub

End Class
