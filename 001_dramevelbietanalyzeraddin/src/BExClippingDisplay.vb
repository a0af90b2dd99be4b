' User control that edits the horizontal and vertical clipping mode as two sets of four radio
' buttons (Clip, Fullsize, Scroll, ScrollKeepLead) and moves that choice in and out of an
' api.BExParameter under the keys CLIPMODEX and CLIPMODEY. SetProperties loads the buttons either
' from a parameter passed in or from the item's serialized state. GetProperties writes the checked
' buttons back using the same keys and mode strings. DisableScrolling can lock both axes to
' Fullsize. Whenever a Scroll button changes, the control raises DisableFormula to tell its host
' whether either axis is now in plain Scroll mode.
Partial Public Class BExClippingDisplay
    Inherits System.Windows.Forms.UserControl
    Friend Event DisableFormula(ByVal iValue As Boolean)

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent because InitTexts writes captions onto the
        ' designer-created group boxes and buttons, which only exist once that call has run.
        Init()
    End Sub

'#########################################################################################################################
'#########################################################################################################################
'#########################################################################################################################
    'Friend Methods
    Friend Sub GetProperties(ByVal iParameter As api.BExParameter)
        ' Each axis is mapped from its checked button to a mode string; if none of its four
        ' buttons is checked, the empty string is stored for that axis.
        Dim lResult As String = ""
        lResult = ""

        If rbClipX.Checked Then
            lResult = "CLIP"
        ElseIf rbFullsizeX.Checked Then
            lResult = "FULLSIZE"
        ElseIf rbScrollX.Checked Then
            lResult = "SCROLL"
        ElseIf rbScrollKeepLeadX.Checked Then
            lResult = "SCROLLKEEPLEAD"
        End If
        ' Stored at index 0 under CLIPMODEX; SetProperties reads the same key and maps these
        ' strings back to buttons.
        iParameter.Add("CLIPMODEX", 0, lResult)

        ' Reset so that a Y axis with no checked button stores an empty string instead of
        ' inheriting the X result.
        lResult = ""
        If rbClipY.Checked Then
            lResult = "CLIP"
        ElseIf rbFullsizeY.Checked Then
            lResult = "FULLSIZE"
        ElseIf rbScrollY.Checked Then
            lResult = "SCROLL"
        ElseIf rbScrollKeepLeadY.Checked Then
            lResult = "SCROLLKEEPLEAD"
        End If
        iParameter.Add("CLIPMODEY", 0, lResult)
    End Sub
'#########################################################################################################################
'#########################################################################################################################
'#########################################################################################################################
    Friend Overloads Sub SetProperties(ByVal iItem As BExExcelItem, Optional ByVal iParameter As api.BExParameter = Nothing)
        Dim lParameter As api.BExParameter
        Dim lValue As String

        lParameter = Nothing
        ' With no parameter passed, the current state is read from a BExParameter built by
        ' BExExcelItem.CopyTo from the item's serialized form.
        If iParameter Is Nothing Then
            lParameter = BExExcelItem.CopyTo(iItem.Serialize)
            lValue = lParameter.Item("CLIPMODEX")
            ' Any value other than the three named strings selects ScrollKeepLead. That includes
            ' SCROLLKEEPLEAD itself and the empty string GetProperties stores when nothing was
            ' checked, so a save and reload keeps ScrollKeepLead.
            Select Case lValue
                Case "CLIP"
                    rbClipX.Checked = True
                Case "FULLSIZE"
                    rbFullsizeX.Checked = True
                Case "SCROLL"
                    ' Checking a Scroll button here fires its CheckedChanged handler, so loading a
                    ' SCROLL mode also raises DisableFormula(True).
                    rbScrollX.Checked = True
                Case Else
                    rbScrollKeepLeadX.Checked = True    'Gives default value as ScrollKeepLead
            End Select
            lValue = lParameter.Item("CLIPMODEY")
            Select Case lValue
                Case "CLIP"
                    rbClipY.Checked = True
                Case "FULLSIZE"
                    rbFullsizeY.Checked = True
                Case "SCROLL"
                    rbScrollY.Checked = True
                Case Else
                    rbScrollKeepLeadY.Checked = True
            End Select
        Else
            ' Same mapping as above, read from the caller's parameter instead of the item; for
            ' example CLIPMODEX = SCROLL and CLIPMODEY = CLIP checks rbScrollX and rbClipY.
            lValue = iParameter.Item("CLIPMODEX")
            Select Case lValue
                Case "CLIP"
                    rbClipX.Checked = True
                Case "FULLSIZE"
                    rbFullsizeX.Checked = True
                Case "SCROLL"
                    rbScrollX.Checked = True
                Case Else
                    rbScrollKeepLeadX.Checked = True
            End Select
            lValue = iParameter.Item("CLIPMODEY")
            Select Case lValue
                Case "CLIP"
                    rbClipY.Checked = True
                Case "FULLSIZE"
                    rbFullsizeY.Checked = True
                Case "SCROLL"
                    rbScrollY.Checked = True
                Case Else
                    rbScrollKeepLeadY.Checked = True
            End Select
        End If
    End Sub
'#########################################################################################################################
'#########################################################################################################################
'#########################################################################################################################
    Friend Sub DisableScrolling(ByVal iDisableScroll As Boolean)
        ' When true, both axes are forced to Fullsize and the other three buttons on each axis are
        ' disabled; the Fullsize buttons' Enabled state is not changed here.
        If iDisableScroll Then
            rbClipX.Enabled = False
            ' If checking Fullsize unchecks a Scroll button, that button's handler reports the new
            ' state through DisableFormula.
            rbFullsizeX.Checked = True
            rbScrollX.Enabled = False
            rbScrollKeepLeadX.Enabled = False

            rbClipY.Enabled = False
            rbFullsizeY.Checked = True
            rbScrollY.Enabled = False
            rbScrollKeepLeadY.Enabled = False
        Else
            ' Re-enables all eight buttons but leaves the selection as it is, so after a disable
            ' both axes stay on Fullsize until the user or SetProperties changes them.
            rbClipX.Enabled = True
            rbFullsizeX.Enabled = True
            rbScrollX.Enabled = True
            rbScrollKeepLeadX.Enabled = True

            rbClipY.Enabled = True
            rbFullsizeY.Enabled = True
            rbScrollY.Enabled = True
            rbScrollKeepLeadY.Enabled = True
        End If
    End Sub
'#########################################################################################################################
'#########################################################################################################################
'#########################################################################################################################
'#########################################################################################################################
'#########################################################################################################################
'#########################################################################################################################
    Private Sub Init()
        ' InitAccessibility has no body, so only InitTexts does any work here.
        InitAccessibility()
        InitTexts()
    End Sub
'#########################################################################################################################
'#########################################################################################################################
'#########################################################################################################################
    Private Sub InitAccessibility()
    End Sub
'#########################################################################################################################
'#########################################################################################################################
'#########################################################################################################################
    Private Sub InitTexts()
        ' Captions come from BExAddInTexts; the X and Y groups share the same four mode captions.
        Me.gbxXCoord.Text = BExAddInTexts.ClipXCoord
        Me.rbClipX.Text = BExAddInTexts.ClipModeClip
        Me.rbFullsizeX.Text = BExAddInTexts.ClipModeFullsize
        Me.rbScrollX.Text = BExAddInTexts.ClipModeScroll
        Me.rbScrollKeepLeadX.Text = BExAddInTexts.ClipModeScrollKeepLead

        Me.gbxYCoord.Text = BExAddInTexts.ClipYCoord
        Me.rbClipY.Text = BExAddInTexts.ClipModeClip
        Me.rbFullsizeY.Text = BExAddInTexts.ClipModeFullsize
        Me.rbScrollY.Text = BExAddInTexts.ClipModeScroll
        Me.rbScrollKeepLeadY.Text = BExAddInTexts.ClipModeScrollKeepLead
    End Sub
'#########################################################################################################################
'#########################################################################################################################
'#########################################################################################################################
    Private Sub rbScrollX_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbScrollX.CheckedChanged
        ' Only plain Scroll counts; choosing ScrollKeepLead on either axis does not by itself
        ' raise DisableFormula(True).
        If rbScrollX.Checked Then
            RaiseEvent DisableFormula(True)
        Else
            ' On uncheck the result depends on the other axis: with X leaving Scroll and Y on Clip
            ' this raises DisableFormula(False), while with Y on Scroll it stays True.
            RaiseEvent DisableFormula(rbScrollX.Checked Or rbScrollY.Checked)
        End If
    End Sub

    '#########################################################################################################################
    '#########################################################################################################################
    '#########################################################################################################################
    Private Sub rbScrollY_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbScrollY.CheckedChanged
        ' Mirror of the X handler; either axis entering Scroll disables formulas.
        If rbScrollY.Checked Then
            RaiseEvent DisableFormula(True)
        Else
            ' When Y leaves Scroll, formulas stay disabled only if X is still on Scroll.
            RaiseEvent DisableFormula(rbScrollX.Checked Or rbScrollY.Checked)
        End If
    End Sub
End Class
