Imports dramevel.bi.et.Communication.RSR_XLS_RFC
Imports dramevel.bi.et.common

''' <summary>
''' The messages of an application or of one backend reply. Render messages are the ones the front
''' end adds while it works; net messages come from the backend. DataChanged fires on every change.
''' </summary>
Public Class BExMessages
    Implements IEnumerable

    Private ReadOnly pMessages As New List(Of BExMessage)
    Private ReadOnly pRenderMessages As New List(Of BExMessage)
    Private pDisplayed As Boolean

    Public Event DataChanged()

    Friend Sub New()
    End Sub

    ''' <summary>The messages of a backend message table (Nothing gives no messages).</summary>
    Public Sub New(ByVal itMessages As BICS_PROV_T_MESSAGE)
        AddMessages(itMessages)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return pMessages.Count
        End Get
    End Property

    ''' <summary>True once the user has seen the messages; adding a message resets it.</summary>
    Public Property Displayed() As Boolean
        Get
            Return pDisplayed
        End Get
        Set(ByVal value As Boolean)
            pDisplayed = value
        End Set
    End Property

    ''' <summary>The most severe type among the messages; None when there are none.</summary>
    Public ReadOnly Property WorstMessageType() As BExMessageProvider.BExMessageType
        Get
            Dim lWorst As BExMessage.MessageType = BExMessage.MessageType.Unknown
            For Each lMessage As BExMessage In pMessages
                If lMessage.MsgTy > lWorst Then lWorst = lMessage.MsgTy
            Next
            Select Case lWorst
                Case BExMessage.MessageType.Success
                    Return BExMessageProvider.BExMessageType.Success
                Case BExMessage.MessageType.Information
                    Return BExMessageProvider.BExMessageType.Information
                Case BExMessage.MessageType.Warning
                    Return BExMessageProvider.BExMessageType.Warning
                Case BExMessage.MessageType.Error
                    Return BExMessageProvider.BExMessageType.Error
                Case BExMessage.MessageType.Unknown
                    Return BExMessageProvider.BExMessageType.None
                Case Else
                    Return BExMessageProvider.BExMessageType.Termination
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Adds a message that the front end raised. With iUnique a message of the same class, number
    ''' and text that is already there is not added again.
    ''' </summary>
    Public Sub AddRenderMessage(ByVal iText As String, Optional ByVal iType As BExMessage.MessageType = BExMessage.MessageType.Warning, _
                                Optional ByVal iSource As String = "", Optional ByVal iNumber As String = "", Optional ByVal iClass As String = "", _
                                Optional ByVal iUnique As Boolean = False, Optional ByVal iMSGV1 As String = "", Optional ByVal iMSGV2 As String = "", _
                                Optional ByVal iMSGV3 As String = "", Optional ByVal iMSGV4 As String = "")
        Dim lMessage As BExMessage = Add(iText, iType, iSource, iNumber, iClass, iUnique, iMSGV1, iMSGV2, iMSGV3, iMSGV4)
        If lMessage IsNot Nothing Then pRenderMessages.Add(lMessage)
    End Sub

    ''' <summary>Adds a message of the backend, given field by field.</summary>
    Public Sub AddNetMessage(ByVal iText As String, ByVal iType As BExMessage.MessageType, ByVal iSource As String, ByVal iNumber As String, _
                             ByVal iClass As String, ByVal iUnique As Boolean, ByVal iMSGV1 As String, ByVal iMSGV2 As String, _
                             ByVal iMSGV3 As String, ByVal iMSGV4 As String)
        Add(iText, iType, iSource, iNumber, iClass, iUnique, iMSGV1, iMSGV2, iMSGV3, iMSGV4)
    End Sub

    ''' <summary>Adds the rows of a backend message table.</summary>
    Friend Sub AddMessages(ByVal itMessages As BICS_PROV_T_MESSAGE)
        If itMessages Is Nothing OrElse itMessages.Count = 0 Then Return
        For Each lRow As BICS_PROV_MESSAGE In itMessages
            pMessages.Add(New BExMessage(lRow))
        Next
        pDisplayed = False
        RaiseEvent DataChanged()
    End Sub

    Private Function Add(ByVal iText As String, ByVal iType As BExMessage.MessageType, ByVal iSource As String, ByVal iNumber As String, _
                         ByVal iClass As String, ByVal iUnique As Boolean, ByVal iMSGV1 As String, ByVal iMSGV2 As String, _
                         ByVal iMSGV3 As String, ByVal iMSGV4 As String) As BExMessage
        Dim lMessage As New BExMessage(iText, iType, iNumber, iClass, iMSGV1, iMSGV2, iMSGV3, iMSGV4)
        If iUnique AndAlso pMessages.Exists(Function(m) m.Arbgb = lMessage.Arbgb AndAlso m.TextNR = lMessage.TextNR AndAlso m.Text = lMessage.Text) Then
            Return Nothing
        End If
        Trace.WriteLine("BExMessages: " & iType.ToString & " " & iSource & " " & iClass & " " & iNumber & " " & iText)
        pMessages.Add(lMessage)
        pDisplayed = False
        RaiseEvent DataChanged()
        Return lMessage
    End Function

    ''' <summary>Removes the messages that the front end raised and keeps the backend's.</summary>
    Public Sub ClearRenderMessages()
        If pRenderMessages.Count = 0 Then Return
        pMessages.RemoveAll(Function(m) pRenderMessages.Contains(m))
        pRenderMessages.Clear()
        RaiseEvent DataChanged()
    End Sub

    Public Sub ClearAll()
        pMessages.Clear()
        pRenderMessages.Clear()
        RaiseEvent DataChanged()
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return pMessages.GetEnumerator()
    End Function

End Class
