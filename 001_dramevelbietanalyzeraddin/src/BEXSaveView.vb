' A dialog that saves a view through a data provider and closes only when the application's
' message list holds no error after the save, while DoSaving saves, then refreshes and re-renders
' the application.
Imports dramevel.bi.et.analyzer.api

Friend NotInheritable Class BEXSaveView
#Region "fields/properties"
    Private pDataProvider As BExDataProvider
#End Region

#Region "initfunctions"
    ''' <summary>
    ''' Builds only the controls; callers must use the overload taking a data provider, since every
    ''' save path dereferences it.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
        InitAccessibility()
    End Sub

    Public Sub New(ByVal iDataProvider As BExDataProvider)
        Me.New()
        SetProperties(iDataProvider)
    End Sub

    ''' <summary>
    ''' Uses the label captions as accessible names so each text box is announced by its label.
    ''' </summary>
    Private Sub InitAccessibility()
        Me.tbxText.AccessibleName = Me.lblText.Text
        Me.tbxViewName.AccessibleName = Me.lblViewName.Text
    End Sub
#End Region


    Friend Function DoSaving(ByVal iViewName As String, ByVal iText As String, ByVal iOverwrite As Boolean) As Boolean
        ' Returns True regardless of the outcome, because no messages are inspected here.
        pDataProvider.SaveView(iViewName, iText, iOverwrite, False)

        pDataProvider.Application.FrontendUpdate(False, False, Nothing)
        pDataProvider.Application.Render(Nothing, BExApplication.BExRenderMode.Normal, Nothing)
        Return True
    End Function

#Region "common methods"
    Private Sub SetProperties(ByVal iDataProvider As BExDataProvider)
        pDataProvider = iDataProvider
    End Sub
#End Region

#Region "event handler methods"
    Private Sub btnOkay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOkay.Click
        pDataProvider.SaveView(Me.tbxViewName.Text, Me.tbxText.Text, Me.cbxOverwriteExistingView.Checked, False)

        Dim iMessage As BExMessage

        Dim iBoolean As Boolean = True
        ' One error message keeps the dialog open; other message types don't block closing.
        For Each iMessage In pDataProvider.Application.Messages
            If iMessage.MsgTy = BExMessage.MessageType.Err Then
                iBoolean = False
            End If
        Next

        If iBoolean Then
            Me.Close()
        Else
            ' On error the messages are shown and the form stays open for correction.
            Dim app As BExExcelApplication = pDataProvider.Application
            app.ShowMessages()
        End If

    End Sub
#End Region
End Class
