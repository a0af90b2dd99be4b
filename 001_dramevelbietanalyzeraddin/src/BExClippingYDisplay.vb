' User control for the vertical clipping mode alone, offering three choices (Clip, FullSize,
' Scroll) and storing them in an api.BExParameter under CLIPMODEY. SetProperties loads the buttons
' from a parameter passed in or from the item's serialized state, and GetProperties writes the
' choice back. Unlike BExClippingDisplay it has no ScrollKeepLead option and raises no events.
Partial Public Class BExClippingYDisplay
    Inherits System.Windows.Forms.UserControl

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent because InitTexts sets captions on the designer-created
        ' controls.
        Init()
    End Sub

'#########################################################################################################################
'#########################################################################################################################
'#########################################################################################################################
    'Friend Methods
    Friend Sub GetProperties(ByVal iParameter As api.BExParameter)
        ' Scroll is the fallback when neither Clip nor FullSize is checked, so a non-empty mode is
        ' always written.
        Dim lResult As String = ""

        If rbClipY.Checked Then
            lResult = "CLIP"
        ElseIf rbFullSizeY.Checked Then
            lResult = "FULLSIZE"
        Else
            lResult = "SCROLL"
        End If
        ' Only CLIPMODEY is written; any CLIPMODEX entry in the parameter is left to other code.
        iParameter.Add("CLIPMODEY", 0, lResult)
    End Sub
'#########################################################################################################################
'#########################################################################################################################
'#########################################################################################################################
    Friend Overloads Sub SetProperties(ByVal iItem As BExExcelItem, Optional ByVal iParameter As api.BExParameter = Nothing)
        Dim lParameter As api.BExParameter
        Dim lValue As String

        ' Without a parameter, the value is read from a BExParameter built by BExExcelItem.CopyTo
        ' from the item's serialized form.
        If iParameter Is Nothing Then
            lParameter = BExExcelItem.CopyTo(iItem.Serialize)
            lValue = lParameter.Item("CLIPMODEY")
            ' Anything but CLIP or FULLSIZE checks Scroll. A SCROLLKEEPLEAD value written by
            ' BExClippingDisplay therefore comes back here as Scroll, and a later GetProperties
            ' writes SCROLL.
            Select Case lValue
                Case "CLIP"
                    rbClipY.Checked = True
                Case "FULLSIZE"
                    rbFullSizeY.Checked = True
                Case Else
                    rbScrollY.Checked = True
            End Select
        Else
            ' Same mapping, read from the caller's parameter.
            lValue = iParameter.Item("CLIPMODEY")
            Select Case lValue
                Case "CLIP"
                    rbClipY.Checked = True
                Case "FULLSIZE"
                    rbFullSizeY.Checked = True
                Case Else
                    rbScrollY.Checked = True
            End Select
        End If
    End Sub
'#########################################################################################################################
'#########################################################################################################################
'#########################################################################################################################
    Private Sub Init()
        ' InitAccessibility has no body; only InitTexts sets anything.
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
        ' Uses the same BExAddInTexts entries as the Y group of BExClippingDisplay.
        Me.gbxYCoord.Text = BExAddInTexts.ClipYCoord
        Me.rbClipY.Text = BExAddInTexts.ClipModeClip
        Me.rbFullSizeY.Text = BExAddInTexts.ClipModeFullsize
        Me.rbScrollY.Text = BExAddInTexts.ClipModeScroll
    End Sub
End Class
