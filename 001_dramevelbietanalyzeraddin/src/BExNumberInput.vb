''' <summary>
''' A label next to a text box that accepts a non-negative whole number. Every edit of the text box
''' is cleaned to its digits, parsed into pNumber and clamped to Min and, when Max is positive, to
''' Max. The cleaned value is written back into the box. The Number setter writes only to the box,
''' so every value passes through the same checks. The two size handlers keep the control as wide as
''' label plus box plus margins.
''' </summary>
Public Class BExNumberInput

    Private pLabel As String = Nothing
    Private pMax As Integer = 0
    Private pMin As Integer = 0
    Private pNumber As Integer = 20

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Init()

    End Sub

    Private Sub Init()
        InitAccessibility()
        InitTexts()
    End Sub

    Private Sub InitAccessibility()
    End Sub

    Private Sub InitTexts()
        lblNumber.Text = BExAddInTexts.MaximumNumberOfDisplayedValues
    End Sub


    Public Property Label() As String
        Get
            Return lblNumber.Text
        End Get
        Set(ByVal Value As String)
            lblNumber.Text = Value
        End Set
    End Property

    Public Property LabelWidth() As Integer
        Get
            Return lblNumber.Width
        End Get
        Set(ByVal Value As Integer)
            lblNumber.Width = Value
        End Set
    End Property

    Public Property Max() As Integer
        Get
            Return pMax
        End Get
        Set(ByVal Value As Integer)
            pMax = Value
        End Set
    End Property

    Public Property Min() As Integer
        Get
            Return pMin
        End Get
        Set(ByVal Value As Integer)
            pMin = Value
        End Set
    End Property

    Public Property Number() As Integer
        Get
            Return pNumber
        End Get
        Set(ByVal Value As Integer)
            ' The value reaches pNumber only through tbxNumber_TextChanged, so it is clamped
            ' there; with Max 100, setting 500 leaves Number at 100.
            tbxNumber.Text = Value
        End Set
    End Property

    Public Property NumberWidth() As Integer
        Get
            Return tbxNumber.Width
        End Get
        Set(ByVal Value As Integer)
            tbxNumber.Width = Value
        End Set
    End Property

    Private Sub lblNumber_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblNumber.SizeChanged
        ' There is a 4-pixel gap after the label and 4 pixels after the box, so a 120-wide label
        ' and a 40-wide box give 168.
        Me.Width = Me.lblNumber.Width + 4 + Me.tbxNumber.Width + 4
        Me.tbxNumber.Left = Me.lblNumber.Width + 4
    End Sub

    Private Sub tbxNumber_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxNumber.SizeChanged
        Me.Width = Me.lblNumber.Width + 4 + Me.tbxNumber.Width + 4
    End Sub

    ' To avoid infinite loops in tbxNumber_TextChanged
    Private flag As Boolean
    Private Sub tbxNumber_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxNumber.TextChanged
        ' This prevents a stack overflow

        If flag = True Then Return
        ' Each assignment to tbxNumber.Text below raises TextChanged again, and the flag makes
        ' those nested calls return at once.
        flag = True


        Dim zeroFlg As Boolean = False
        Dim zeroString As String = Nothing

        ' allow only digits, set pNumber
        For i As Integer = 0 To tbxNumber.Text.Length - 1
            ' Characters that are not numbers are dropped. Zeros before the first nonzero digit
            ' only set zeroFlg, so "a007" becomes "7" and "00" leaves zeroString Nothing.
            If Char.IsNumber(tbxNumber.Text, i) Then
                If tbxNumber.Text.Substring(i, 1) = "0" AndAlso zeroString Is Nothing Then
                    zeroFlg = True
                Else
                    zeroFlg = False
                    zeroString = zeroString & tbxNumber.Text.Substring(i, 1)
                End If
            End If
        Next

        tbxNumber.Text = zeroString

        ' avoid empty input
        If zeroFlg Then
            ' zeroFlg is still True only when every digit was 0, so "000" shows one 0 instead of
            ' an empty box.
            tbxNumber.Text = "0"
        End If

        ' don't allow empty string
        If tbxNumber.Text.Length <= 0 Then
            ' Input with no digits counts as 0 even though the box stays empty, unless the Min
            ' check below fills it.
            pNumber = 0
        Else
            If Not Integer.TryParse(tbxNumber.Text, pNumber) Then
                ' More digits than an Integer can hold: keep the largest Integer.
                pNumber = Integer.MaxValue
                tbxNumber.Text = pNumber
            End If
        End If

        ' check min
        If (pNumber < pMin) Then
            ' This also catches empty input, so with Min 1 an empty box becomes 1.
            tbxNumber.Text = pMin
            pNumber = pMin
        End If
        ' check max
        If pMax > 0 AndAlso pNumber > pMax Then
            ' A Max of 0 or less means no upper bound; with Max 100, input 250 becomes 100.
            tbxNumber.Text = pMax
            pNumber = pMax
        End If


        ' Cleared so the next edit made by the user is checked again.
        flag = False

    End Sub

End Class
