Imports System
Imports System.Windows.Forms
Public Class BExPassword

    Inherits Form

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Reads the flag kept on the application object rather than on the form, so the caller can
    ''' still check it after the dialog has closed; only cmdOk_Click writes it.
    ''' </summary>
    Friend ReadOnly Property PasswordValidated() As Boolean
        Get
            Return pApplication.PasswordValidated
        End Get
    End Property
    ''' <summary>
    ''' Use this constructor: it runs the designer setup first so the controls exist, and the Load
    ''' and OK handlers both dereference pApplication.
    ''' </summary>
    Friend Sub New(ByVal iApplication As BExExcelApplication)
        MyClass.New()
        Me.pApplication = iApplication
    End Sub

    Private pApplication As BExExcelApplication

    Private Sub Init()
        lblPassword.Text = BExAddInTexts.Password
        lblWorkbookId.Text = BExAddInTexts.WorkbookName
    End Sub

    ''' <summary>
    ''' The workbook ID is filled before Init sets the label captions.
    ''' </summary>
    Private Sub BExPassword_Load(ByVal iSender As Object, _
                                 ByVal iEventArgs As System.EventArgs) _
                                 Handles MyBase.Load
        Me.txtWorkbookID.Text = pApplication.Properties.WorkbookId
        Init()
    End Sub

    ''' <summary>
    ''' Cancel leaves PasswordValidated at whatever value it already had.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal iSender As Object, _
                                ByVal iEventArgs As System.EventArgs) _
                                Handles cmdCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' On a match the flag is set and the dialog closes. On a mismatch the flag is cleared, a
    ''' message is shown and the dialog stays open for another try.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal iSender As Object, _
                            ByVal iEventArgs As System.EventArgs) _
                            Handles cmdOk.Click
        If Me.txtPassword.Text = pApplication.Properties.Password() Then
            pApplication.PasswordValidated = True
            Me.Close()
            Return
        End If
        pApplication.PasswordValidated = False
        MsgBox(BExAddInTexts.ThePasswordIsWrong, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
    End Sub

End Class
