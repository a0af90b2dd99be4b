''' <summary>
''' Toolbar button with a drop-down menu to choose how texts and keys are displayed.
''' </summary>
Public Class BExTechTextDisplay

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Must follow InitializeComponent, which creates tblTechButton.
        InitDisplayMenu()

    End Sub

    ''' <summary>
    ''' Change the display mode of the result set
    ''' </summary>
    ''' <param name="iNewMode">New Display mode</param>
    Private Sub ChangeDisplayMode(ByVal iNewMode As DisplayMode)

        ' Clear all items so exactly one is checked afterwards.
        tbiDescription.Checked = False
        tbiDescTechName.Checked = False
        tbiTechNameDesc.Checked = False
        tbiTechnicalName.Checked = False

        GetDisplayModeButton(iNewMode).Checked = True

        ' Raised even when the mode is unchanged, including from SetDefaultMode.
        RaiseEvent DisplayModeChanged(iNewMode)
    End Sub

    Friend Enum DisplayMode
        Text
        Key
        TextKey
        KeyText
    End Enum
    Private WithEvents tbiDescription As New System.Windows.Forms.MenuItem
    Private WithEvents tbiTechnicalName As New System.Windows.Forms.MenuItem
    Private WithEvents tbiDescTechName As New System.Windows.Forms.MenuItem
    Private WithEvents tbiTechNameDesc As New System.Windows.Forms.MenuItem
    Private WithEvents ctxDisplayMenu As System.Windows.Forms.ContextMenu
    Friend Event DisplayModeChanged(ByVal iMode As BExTechTextDisplay.DisplayMode)

    ''' <summary>
    ''' Get the menu item of one of the display modes.
    ''' </summary>
    ''' <param name="iMode">display mode</param>
    ''' <returns>menu item</returns>
    Private Function GetDisplayModeButton(ByVal iMode As BExTechTextDisplay.DisplayMode) As System.Windows.Forms.MenuItem
        Select Case iMode
            Case DisplayMode.Key
                Return Me.tbiTechnicalName
            Case DisplayMode.KeyText
                Return Me.tbiTechNameDesc
            Case DisplayMode.Text
                Return Me.tbiDescription
            Case DisplayMode.TextKey
                Return Me.tbiDescTechName
            Case Else
                ' Only reached for values outside the four declared modes.
                Throw New Exception("BExTechTextDisplay.GetDisplayModeButton: " & iMode.ToString)
        End Select
    End Function

    ''' <summary>
    ''' Add the display mode into the context menu.
    ''' </summary>
    Private Sub InitDisplayMenu()
        tbiDescription.Text = BExAddInTexts.Text
        tbiTechnicalName.Text = BExAddInTexts.Key
        tbiDescTechName.Text = BExAddInTexts.TextAndKey
        tbiTechNameDesc.Text = BExAddInTexts.KeyAndText

        ' The array order is the order the items appear in the drop-down.
        ctxDisplayMenu = New System.Windows.Forms.ContextMenu(New System.Windows.Forms.MenuItem() {tbiDescription, tbiTechnicalName, tbiDescTechName, tbiTechNameDesc})
        tblTechButton.DropDownMenu = ctxDisplayMenu
    End Sub

    ''' <summary>
    ''' Set the default display mode.
    ''' </summary>
    ''' <param name="iMode">display mode</param>
    Friend Sub SetDefaultMode(ByVal iMode As BExTechTextDisplay.DisplayMode)
        ChangeDisplayMode(iMode)
    End Sub

    Private Sub tbiDescription_Click(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles tbiDescription.Click
        ChangeDisplayMode(DisplayMode.Text)
    End Sub
    Private Sub tbiDescTechName_Click(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles tbiDescTechName.Click
        ChangeDisplayMode(DisplayMode.TextKey)
    End Sub
    Private Sub tbiTechnicalName_Click(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles tbiTechnicalName.Click
        ChangeDisplayMode(DisplayMode.Key)
    End Sub
    Private Sub tbiTechNameDesc_Click(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles tbiTechNameDesc.Click
        ChangeDisplayMode(DisplayMode.KeyText)
    End Sub
    ''' <summary>
    ''' Clicking the button itself, not its arrow, always switches to Text.
    ''' </summary>
    Private Sub tlbTechName_ButtonClick(ByVal iSender As System.Object, ByVal iEventArgs As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbTechName.ButtonClick
        ChangeDisplayMode(DisplayMode.Text)
    End Sub


End Class
