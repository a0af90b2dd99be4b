' Lets the user choose a cell limit as the default, the maximum or a custom number, and converts
' between that choice and a string code. Initialize fills a three-item combo box and records each
' item's index. GetSelectedNumber maps the selection to "DEF", "MAX", the custom text or "".
' SetSelection maps a code back to a selection. Both return early while the combo box is empty, so
' Initialize must run first; the parameterless constructor leaves it empty. The selection handler
' shows the number box only for the custom item.
Imports dramevel.bi.et.common
Public Class BExSafetyBeltSettings

    Dim pDefaultNumber As String = ""
    Dim pMaximumNumber As String = ""
 
    ''' <summary>
    ''' These hold the indexes returned by Items.Add. All three stay 0 until Initialize, which is
    ''' why every method first checks that the list is not empty.
    ''' </summary>
    Dim pDefaultIndex As Integer
    Dim pMaximumIndex As Integer
    Dim pCustomIndex As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Sub New(ByVal iDefNumber As String, ByVal iMaxNumber As String)
        Me.New()
        Me.Initialize(iDefNumber, iMaxNumber)
    End Sub

    ''' <summary>
    ''' A second call appends three more items, and the indexes then point at the new set.
    ''' </summary>
    Public Sub Initialize(ByVal iDefNumber As String, ByVal iMaxNumber As String)
        pDefaultNumber = iDefNumber
        pMaximumNumber = iMaxNumber

        lblMaxNumberOfCells.Text = BExAddInTexts.MaximumNumberOfCells
        pDefaultIndex = cbxSafetyBeltSelection.Items.Add(BExAddInTexts.DefaultNumber(pDefaultNumber))
        pMaximumIndex = cbxSafetyBeltSelection.Items.Add(BExAddInTexts.MaximumNumber(pMaximumNumber))
        pCustomIndex = cbxSafetyBeltSelection.Items.Add(BExAddInTexts.CustomNumberOfCells)
        tbxNumber.Visible = False
        ' Selecting the default item also runs the selection handler, which keeps the number box
        ' hidden.
        cbxSafetyBeltSelection.SelectedIndex = pDefaultIndex
    End Sub

    Public Function GetSelectedNumber() As String
        If cbxSafetyBeltSelection.Items.Count <= 0 Then
            Return ""
        End If

        Dim lSelection As Integer = cbxSafetyBeltSelection.SelectedIndex
        If lSelection = pDefaultIndex Then
            Return "DEF"
        ElseIf lSelection = pMaximumIndex Then
            Return "MAX"
        ElseIf lSelection = pCustomIndex Then
            ' CInt throws on empty or non-numeric text, and the Catch turns that into "". With a
            ' maximum of "5000": "7000" gives "MAX", "-3" gives "", and "250" gives "250".
            ' Accepted text is returned as typed, not as the converted value.
            Try
                ' check if 
                ' - the value is valid: minimum = 0, maximum = pMaximumNumber
                If CInt(tbxNumber.Text) < 0 Then
                    Return ""
                ElseIf CInt(tbxNumber.Text) > CInt(pMaximumNumber) Then
                    Return "MAX"
                Else
                    Return tbxNumber.Text
                End If
            Catch ex As Exception
                Return ""
            End Try
        Else
            Return ""
        End If

    End Function

    Public Sub SetSelection(ByVal iSelection As String)
        ' if the items list is emtpy, a selection cannot be set
        If cbxSafetyBeltSelection.Items.Count <= 0 Then
            Exit Sub
        End If

        tbxNumber.Visible = False

        ' An empty code falls back to the default item, the same as "DEF".
        If iSelection = "" Then
            cbxSafetyBeltSelection.SelectedIndex = pDefaultIndex
            Exit Sub
        End If

        Select Case iSelection
            Case "DEF"
                cbxSafetyBeltSelection.SelectedIndex = pDefaultIndex
            Case "MAX"
                cbxSafetyBeltSelection.SelectedIndex = pMaximumIndex
            Case Else
                ' Any other string, numeric or not, selects the custom item and goes into the
                ' number box. The box is shown only through the selection handler when the index
                ' actually changes.
                cbxSafetyBeltSelection.SelectedIndex = pCustomIndex
                cbxSafetyBeltSelection.Visible = True
                tbxNumber.Text = iSelection
        End Select

    End Sub

    Private Sub cbxSafetyBeltSelection_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxSafetyBeltSelection.SelectedIndexChanged
        ' This guard keeps the handler quiet while items are being added during Initialize.
        If cbxSafetyBeltSelection.Items.Count <= 0 Then
            Exit Sub
        End If

        If cbxSafetyBeltSelection.SelectedIndex = pCustomIndex Then
            tbxNumber.Visible = True
        Else
            tbxNumber.Visible = False
        End If
    End Sub

End Class
