' Dialog shown when a server connection is lost, built around the exception passed to the
' constructor. Init fills the captions from the text pool and stores the exception, then either
' lists every message carried by the exception or, when there are none, shows the exception text
' in a text box. Double-clicking a row writes an HTML file to the temp folder and opens it in the
' default browser. The file holds the long text when one is found, else the encoded short text.
' Init must follow InitializeComponent because it sets controls created there.
Option Strict Off
Option Explicit On

Imports System.IO
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication

<CLSCompliant(False)> Partial Public Class BExServerError

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set only in Init; AddMessageToList reads its message collection afterwards.
    ''' </summary>
    Private pException As BExApplication.BExConnectionLostException

    Public Sub New(ByVal iException As BExApplication.BExConnectionLostException)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Init(iException)

    End Sub

    Private Sub AddMessageToList()
        Dim lImageIndex As Integer
        Dim lItem As ListViewItem

        ' Abort and Error share image 2, Success and Unknown share image 1. A type not listed
        ' keeps the previous row's image, or 0 on the first row.
        For Each lMsg As BExMessage In pException.MessageCollection
            Select Case lMsg.MsgTy
                Case BExMessage.MessageType.Abort
                    lImageIndex = 2
                Case BExMessage.MessageType.Critical
                    lImageIndex = 0
                Case BExMessage.MessageType.Success
                    lImageIndex = 1
                Case BExMessage.MessageType.Unknown
                    lImageIndex = 1
                Case BExMessage.MessageType.Warning
                    lImageIndex = 3
                Case BExMessage.MessageType.Error
                    lImageIndex = 2
            End Select

            ' The first column stays empty so only the icon shows the type; the remaining columns
            ' follow the header order set in Init.
            lItem = New ListViewItem(New String() {"", lMsg.Arbgb, lMsg.TextNR, lMsg.Text}, lImageIndex)
            ' The message is kept on the item so the double-click handler can fetch it back.
            lItem.Tag = lMsg
            Me.ListView1.Items.AddRange(New ListViewItem() {lItem})
        Next lMsg

    End Sub

    ''' <summary>
    ''' Returns the path of a written HTML file, or "" when the message has no class or the pooled
    ''' long text equals the short text. The caller treats "" as the cue to show the short text
    ''' instead.
    ''' </summary>
    Private Shared Function GetLongText(ByVal iMessage As BExMessage) As String
        Dim lText As String
        Dim lSW As StreamWriter
        Dim lFile As String

        If iMessage.Arbgb = "" Then
            Return ""
        End If

        lText = BExTextPool.BWMessageLongText(iMessage.Arbgb, iMessage.TextNR, iMessage.Text, New String() {iMessage.MSGV1, iMessage.MSGV2, iMessage.MSGV3, iMessage.MSGV4})
        If (lText = iMessage.Text) Then
            Return ""

        Else
            ' The GUID in the name keeps each double-click from overwriting an earlier file.
            lFile = BExConnect.Temp & "\BExError_" + BExGUID.GetGuid25() & ".html"
            lSW = New StreamWriter(lFile)
            lSW.Write(lText)
            lSW.Close()
        End If

        Return lFile
    End Function

    Private Sub Init(ByVal iException As BExApplication.BExConnectionLostException)
        pException = iException
        lblConnectionClosed.Text = BExAddInTexts.ConnectionClosed
        lblDetailedDescription.Text = BExAddInTexts.DetailedDescription
        lblServerError.Text = BExAddInTexts.ServerError
        cmdOk.Text = BExAddInTexts.Ok
        clhType.Text = BExAddInTexts.Type
        clhMsgClass.Text = BExAddInTexts.MessageClass
        clhNumber.Text = BExAddInTexts.MessageNumber
        clhDescription.Text = BExAddInTexts.Description

        tbxErrorText.Text = iException.Message
        ' With at least one message the list replaces the text box; otherwise the list is hidden
        ' and the plain exception text is shown.
        If (pException.MessageCollection.Count() > 0) Then
            AddMessageToList()
            tbxErrorText.Visible = False
        Else
            ListView1.Visible = False
            tbxErrorText.Visible = True
        End If

        'Write detailed error in trace
        If iException IsNot Nothing AndAlso iException.InnerException IsNot Nothing Then
            ' Details go to the trace only when an inner exception exists, since its message and
            ' stack trace are written.
            System.Diagnostics.Trace.WriteLine(iException.Message & vbCr & iException.InnerException.Message & vbCr & iException.InnerException.StackTrace)
            System.Diagnostics.Trace.Flush()
        End If
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        ' Double-clicking empty space leaves nothing selected, so nothing is shown.
        If ListView1.SelectedItems.Count = 0 Then Return

        Dim lMessage As BExMessage = CType(ListView1.SelectedItems.Item(0).Tag, BExMessage)
        Dim lFile As String = GetLongText(lMessage)
        If lFile <> "" Then
            ' Quoting the path keeps a temp folder containing spaces as one browser argument.
            System.Diagnostics.Process.Start(BExConnect.Connect.DefaultBrowser, """" & lFile & """")
        Else
            ShowShortText(lMessage)
        End If
    End Sub

    Private Sub ShowShortText(ByVal iMessage As BExMessage)
        Dim lFile As String
        Dim lBro As String
        Dim lSW As StreamWriter

        lFile = BExConnect.Temp & "\BExError_" + BExGUID.GetGuid25() & ".html"
        lSW = New StreamWriter(lFile)
        ' Encoding makes characters such as < in the message show literally rather than as markup.
        lSW.Write(Web.HttpUtility.HtmlEncode(iMessage.Text))
        lSW.Close()
        lBro = BExConnect.Connect.DefaultBrowser
        System.Diagnostics.Process.Start(lBro, """" & lFile & """")
    End Sub

    Private Function StringToBytes(ByVal iString As String) As Byte()
        Dim i As Integer
        Dim lResult As Byte()

        lResult = Nothing
        ' An empty string skips the loop and returns Nothing, not an empty array; each character
        ' becomes one byte via Asc.
        For i = 0 To Len(iString) - 1
            ReDim Preserve lResult(i)
            lResult(i) = Asc(Mid(iString, i + 1, 1))
        Next

        Return lResult
    End Function

    ''' <summary>
    ''' Pairs a key with display text; ToString returns the text, which is what list controls show
    ''' for an item.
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

End Class
