' Shows a collection of BExMessages in a list view and lets the user open a message's long text,
' or its HTML-encoded short text, as a temporary HTML file in the default browser. The constructor
' runs InitializeComponent and then Init, which sets captions, fills the list and sets up context
' help when connected. Double-clicking an item passes its message, kept in the item's Tag, through
' GetLongText and falls back to ShowShortText. The DisplayAutomatically property, Init and the OK
' button all read or write the same BExUserSettings.DisplayMessagesAutomatically value.
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.Communication.BExURLServices
Imports dramevel.bi.et.common

<System.CLSCompliant(False)> _
Friend Class BExMessagePopup
    Implements api.IBExMessagePopup

#Region "Members"
    Private pMessages As BExMessages

#End Region 'Members

#Region "InitAndDispose"
    Public ReadOnly Property Visible() As Boolean Implements api.IBExMessagePopup.Visible
        Get
            Return MyBase.Visible
        End Get
    End Property

    Public Property DisplayAutomatically() As Boolean Implements api.IBExMessagePopup.DisplayAutomatically
        Get
            Return BExUserSettings.DisplayMessagesAutomatically
        End Get
        Set(ByVal Value As Boolean)
            BExUserSettings.DisplayMessagesAutomatically = Value
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent has to run before Init, because Init writes captions into the
    ''' designer-created controls.
    ''' </summary>
    Public Sub New(ByVal iMessages As BExMessages)
        MyBase.New()

        ' Required for Windows Form Designer support
        InitializeComponent()

        Call init(iMessages)
    End Sub

#End Region 'InitAndDispose

#Region "Methods"

    Private Sub AddMessageToList()
        Dim lListItem As ListViewItem
        Dim lImageIndex As Integer
        ' Icon indexes: Information is 0, Warning and Error are 1, Success and Abort are 2, and
        ' Termination is 3. Any other type keeps the index of the previous message, or 0 if it is
        ' the first.
        For Each lMessage As BExMessage In pMessages
            Select Case lMessage.MsgTy
                Case BExMessage.MessageType.Success
                    lImageIndex = 2
                Case BExMessage.MessageType.Information
                    lImageIndex = 0
                Case BExMessage.MessageType.Warning
                    lImageIndex = 1
                Case BExMessage.MessageType.Error
                    lImageIndex = 1
                Case BExMessage.MessageType.Termination
                    lImageIndex = 3
                Case BExMessage.MessageType.Abort
                    lImageIndex = 2
            End Select
            ' The first column is left blank for the icon; the other three match the message
            ' class, number and description headers set in Init. The Tag keeps the message for the
            ' double-click handler.
            lListItem = New ListViewItem(New String() {"", lMessage.Arbgb, lMessage.TextNR, lMessage.Text}, lImageIndex)
            lListItem.Tag = lMessage

            ListView1.Items.AddRange(New ListViewItem() {lListItem})
        Next
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' Saves the checkbox state to the shared user setting and marks the whole collection as
        ' displayed before closing.
        BExUserSettings.DisplayMessagesAutomatically = cbxShowAutomatically.Checked
        pMessages.Displayed = True
        MyBase.Close()
    End Sub
    ''' <summary>
    ''' Returns an empty string when Arbgb or TextNR is empty, or when the text pool returns only
    ''' the short text unchanged. Otherwise it writes the long text to a GUID-named HTML file in the
    ''' temp folder and returns that path.
    ''' </summary>
    Private Shared Function GetLongText(ByVal iMessage As BExMessage) As String
        If iMessage.Arbgb = "" Or iMessage.TextNR = "" Then
            Return ""
        Else
            Dim lText As String = BExTextPool.BWMessageLongText(iMessage.Arbgb, iMessage.TextNR, iMessage.Text, New String() {iMessage.MSGV1, iMessage.MSGV2, iMessage.MSGV3, iMessage.MSGV4})
            If lText = iMessage.Text Then
                Return ""
            End If
            Dim lFileName As String = BExConnect.Temp & "\BExError_" & BExGUID.GetGuid25() & ".html"
            Dim lSW As New System.IO.StreamWriter(lFileName)
            lSW.Write(lText)
            lSW.Close()
            Return lFileName
        End If
    End Function
    Private Sub Init(ByVal iMessages As BExMessages)
        cbxShowAutomatically.Checked = BExUserSettings.DisplayMessagesAutomatically
        pMessages = iMessages
        cmdOk.Text = BExAddInTexts.Ok
        clhType.Text = BExAddInTexts.Type
        clhMsgClass.Text = BExAddInTexts.MessageClass
        clhNumber.Text = BExAddInTexts.MessageNumber
        clhDescription.Text = BExAddInTexts.Description
        Me.Text = BExAddInTexts.MessagePopupTitle
        cbxShowAutomatically.Text = BExAddInTexts.DisplayMessagesAutomatically

        ' An empty collection hides the list view instead of showing an empty grid.
        If pMessages.Count > 0 Then
            AddMessageToList()
        Else
            ListView1.Visible = False
        End If

        ' Help is set up only while connected. If the URL lookup fails, the error is traced. RFC
        ' exceptions, and communication errors that wrap an RFC runtime exception, are also shown
        ' as a connection-lost server error dialog.
        If Communication.CommunicationFactory.Connected Then
            Try
                hlpError.HelpNamespace = GetDocuUrl(BExTopic.tpS_BW_CL_MESSAGE_POPUP, "", Nothing)
                hlpError.SetHelpNavigator(Me, HelpNavigator.Index)
            Catch lCommEx As CommunicationError
                'BExServerError
                BExExcelTraceListener.WriteExceptionToTrace(lCommEx)
                ' Other CommunicationErrors are only traced and close no dialog.
                If TypeOf lCommEx.InnerException Is BExRfcRuntimeException Then
                    Dim lReturn As New Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE
                    Dim lEx As New BExApplication.BExConnectionLostException(CType(lCommEx.InnerException, BExRfcRuntimeException), lReturn)
                    Dim lError As New BExServerError(lEx)
                    lError.ShowDialog()
                End If
            Catch lRFCException As Communication.BExRfcException
                'BExServerError
                BExExcelTraceListener.WriteExceptionToTrace(lRFCException)
                Dim lReturn As New Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE
                Dim lEx As New BExApplication.BExConnectionLostException(lRFCException, lReturn)
                Dim lError As New BExServerError(lEx)
                lError.ShowDialog()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only the first selected item is opened; with no selection the handler just toggles the
    ''' cursor.
    ''' </summary>
    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        Me.Cursor = Cursors.WaitCursor
        If ListView1.SelectedItems.Count > 0 Then
            Dim lMessage As BExMessage = CType(ListView1.SelectedItems(0).Tag, BExMessage)
            Dim lText As String = GetLongText(lMessage)
            If lText <> "" Then
                ' The file path is quoted so that a temp folder containing spaces still reaches
                ' the browser as one argument.
                System.Diagnostics.Process.Start(BExConnect.Connect.DefaultBrowser, """" & lText & """")
            Else
                ShowShortText(lMessage)
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Encodes the short text as HTML so that markup characters in the message appear literally.
    ''' The file is then opened the same way as the long text.
    ''' </summary>
    Private Sub ShowShortText(ByVal iMessage As BExMessage)
        Dim lFileName As String = BExConnect.Temp & "\BExError_" & BExGUID.GetGuid25() & ".html"
        Dim lSW As New System.IO.StreamWriter(lFileName)
        Dim lText As String = Web.HttpUtility.HtmlEncode(iMessage.Text)
        lSW.Write(lText)
        lSW.Close()
        Dim lBrowser As String = BExConnect.Connect.DefaultBrowser
        System.Diagnostics.Process.Start(lBrowser, """" & lFileName & """")
    End Sub
    ''' <summary>
    ''' Grows the array one character at a time with ReDim Preserve and returns Nothing for an empty
    ''' string.
    ''' </summary>
    Private Function StringToBytes(ByVal iString As String) As Byte()
        Dim i As Integer
        Dim lBytes As Byte() = Nothing
        For i = 0 To Len(iString) - 1
            ReDim Preserve lBytes(i)
            lBytes(i) = CByte(Asc((Mid(iString, i + 1, 1))))
        Next
        Return lBytes
    End Function

#End Region ' Methods

#Region "Interfaces"
    ''' <summary>
    ''' ToString returns the display text so list controls show it, while Key carries the associated
    ''' object.
    ''' </summary>
    Private Class ListBoxEntry
        Private pKey As Object
        Private pText As String
        Public ReadOnly Property Key() As Object
            Get
                Return pKey
            End Get
        End Property
        Public Sub New(ByVal iKey As Object, ByVal iText As String)
            pKey = iKey
            pText = iText
        End Sub

        Public Overrides Function ToString() As String
            Return pText
        End Function
    End Class


    Public Overloads Sub Close() Implements api.IBExMessagePopup.Close
        MyBase.Close()
    End Sub

    ''' <summary>
    ''' Shows the form modally, so the call returns only after OK or another close.
    ''' </summary>
    Friend Overloads Sub ShowDialog() Implements api.IBExMessagePopup.ShowDialog
        MyBase.ShowDialog()
    End Sub

#End Region

End Class
