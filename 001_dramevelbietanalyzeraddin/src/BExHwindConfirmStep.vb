' Shows a confirmation dialog warning that unsaved plan values will be lost and asking whether to
' proceed. The constructor builds the designer controls and then fills in their localized
' captions. OK sets the dialog result. DoSaving saves a view through the data provider and then
' re-renders the application.
Imports dramevel.bi.et.analyzer.api

Friend NotInheritable Class BExHwindConfirmStep
    Inherits System.Windows.Forms.Form


    Private pDataProvider As BExDataProvider

    '-------------------------------------------------------------------------------
    ' Constructor
    '-------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Must follow InitializeComponent, because InitTexts writes to controls that the designer
        ' code creates.
        Init()
    End Sub

    '-------------------------------------------------------------------------------
    ' Utility functions
    '-------------------------------------------------------------------------------

    Friend Function DoSaving(ByVal iViewName As String, ByVal iText As String, ByVal iOverwrite As Boolean) As Boolean

        ' iOverwrite is passed through unchanged, the fourth argument is fixed at False, and any
        ' result from SaveView is discarded.
        Call pDataProvider.SaveView(iViewName, iText, iOverwrite, False)

        ' now structure is changed -> re-render
        pDataProvider.Application.Render(Nothing, Nothing, Nothing)

        ' Returns True whenever SaveView and Render complete without throwing.
        Return True
    End Function

    '-------------------------------------------------------------------------------
    ' Methods
    '-------------------------------------------------------------------------------
    Private Sub Init()

        InitTexts()

    End Sub

    Private Sub InitTexts()
        Text = BExAddInTexts.BExAnalyzer
        btnCancel.Text = BExAddInTexts.Cancel
        btnOkay.Text = BExAddInTexts.Ok

        Label1.Text = BExAddInTexts.UnsavedPlanValuesWillGetLost
        Label2.Text = BExAddInTexts.DoYouWantToProceed
    End Sub
    '-------------------------------------------------------------------------------
    ' Eventhandler
    '-------------------------------------------------------------------------------
    Private Sub btnOkay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOkay.Click
        ' On a form opened with ShowDialog, setting DialogResult closes it and hands OK back to
        ' the caller.
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
