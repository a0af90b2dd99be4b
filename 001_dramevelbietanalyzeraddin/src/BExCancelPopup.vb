' Implements a cancel dialog: the constructor sets the captions, and the OK button closes the
' dialog with an Abort result only while the communication factory reports a connection. Helper
' routines turn each message in the held collection into a list view row with an icon chosen by
' message type. Other helpers write a message's long or short text to a uniquely named HTML file
' in the temp folder, and the short-text routine opens that file in the default browser. A shared
' Boolean flag is exposed to other code.
Imports dramevel.bi.et.Communication

<System.CLSCompliant(False)> Partial Public Class BExCancelPopup

    Public Shared psCanceled As Boolean

    Private pMessages As dramevel.bi.et.analyzer.api.BExMessages

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows-Formular-Designer erforderlich.
        InitializeComponent()

        ' Captions are assigned after InitializeComponent so they replace the designer's text with
        ' texts from the add-in text resources.
        Text = BExAddInTexts.RFCCancelPopup
        cmdOk.Text = BExAddInTexts.Cancel

        'Hinzufügen von Initialisierungen nach dem Aufruf von InitializeComponent()
    End Sub

    ''' <summary>
    ''' Pairs a key object with display text; ToString returns the text, so a list box shows the
    ''' text while Key keeps the object.
    ''' </summary>
    Private Class ListBoxEntry
        Private pKey As Object
        Public ReadOnly Property Key() As Object
            Get
                Return pKey
            End Get
        End Property
        Private pText As String
        Public Sub New(ByVal iKey As Object, ByVal iText As String)
            pKey = iKey
            pText = iText
        End Sub
        Public Overrides Function ToString() As String
            Return pText
        End Function
    End Class


    Private Sub AddMessageToList()
        Dim lLI As System.Windows.Forms.ListViewItem, lIconIndex As Integer

        Dim lMSG As dramevel.bi.et.analyzer.api.BExMessage
        For Each lMSG In pMessages
            ' Icon indices are Info 0, Success and Warning 1, Abend and ErrorInWebWindow 2, and
            ' Error 3; any other type keeps the index set for the previous message, or 0 for the
            ' first.
            Select Case lMSG.MsgTy
                Case dramevel.bi.et.analyzer.api.BExMessage.MessageType.Abend
                    lIconIndex = 2
                Case dramevel.bi.et.analyzer.api.BExMessage.MessageType.Info
                    lIconIndex = 0
                Case dramevel.bi.et.analyzer.api.BExMessage.MessageType.Success, dramevel.bi.et.analyzer.api.BExMessage.MessageType.Warning
                    lIconIndex = 1
                Case dramevel.bi.et.analyzer.api.BExMessage.MessageType.Error
                    lIconIndex = 3
                Case dramevel.bi.et.analyzer.api.BExMessage.MessageType.ErrorInWebWindow
                    lIconIndex = 2
            End Select
            ' The first column is left empty next to the icon, followed by the work area, the
            ' message number and the text; the Tag keeps the message itself.
            lLI = New System.Windows.Forms.ListViewItem(New String() {"", lMSG.Arbgb, lMSG.TextNR, lMSG.Text}, lIconIndex)
            lLI.Tag = lMSG
        Next
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' When no connection exists, the click does nothing and the dialog stays open.
        If CommunicationFactory.Connected Then
            DialogResult = System.Windows.Forms.DialogResult.Abort
            Close()
        End If
    End Sub

    Private Shared Function GetLongText(ByVal iMessage As dramevel.bi.et.analyzer.api.BExMessage) As String
        ' Returns an empty string when the work area or the number is empty, or when the pool's
        ' long text equals the short text; otherwise it returns the path of the written file.
        If iMessage.Arbgb = "" Or iMessage.TextNR = "" Then
            Return ""
        Else
            Dim lLongText As String, lFileName As String, lSW As System.IO.StreamWriter
            lLongText = BExTextPool.BWMessageLongText(iMessage.Arbgb, iMessage.TextNR, iMessage.Text, New String() {iMessage.MSGV1, iMessage.MSGV2, iMessage.MSGV3, iMessage.MSGV4})
            If lLongText = iMessage.Text Then
                Return ""
            Else
                ' A GUID-based name gives each call its own file.
                lFileName = BExConnect.Temp & "\" & "BExError_" & dramevel.bi.et.common.BExGUID.GetGuid25 & ".html"
                lSW = New System.IO.StreamWriter(lFileName)
                lSW.Write(lLongText)
                lSW.Close()
                Return lFileName
            End If
        End If
    End Function

    Private Sub ShowShortText(ByVal iMessage As dramevel.bi.et.analyzer.api.BExMessage)
        Dim lFileName As String, lSW As System.IO.StreamWriter, lString As String
        ' The short text is written encoded into an .html file, whose path is passed to the
        ' default browser.
        lFileName = BExConnect.Temp & "\" & "BExError_" & dramevel.bi.et.common.BExGUID.GetGuid25 & ".html"
        lSW = New System.IO.StreamWriter(lFileName)
        ' HTML encoding makes markup characters in the text display literally instead of being
        ' interpreted.
        lSW.Write(Web.HttpUtility.HtmlEncode(iMessage.Text))
        lSW.Close()
        lString = BExConnect.Connect.DefaultBrowser
        ' The path is quoted so that spaces in the temp folder keep it a single argument.
        Call System.Diagnostics.Process.Start(lString, """" & lFileName & """")
    End Sub

    Private Function StringToBytes(ByVal iString As String) As Byte()
        Dim lByte() As Byte = Nothing
        Dim lCount As Integer
        ' The array grows by one element per character and stores each character's Asc code, so
        ' "AB" gives {65, 66}; an empty string returns Nothing.
        For lCount = 0 To Len(iString) - 1
            ReDim Preserve lByte(lCount)
            lByte(lCount) = Asc(Mid(iString, lCount + 1, 1))
        Next lCount
        Return lByte
    End Function

End Class
