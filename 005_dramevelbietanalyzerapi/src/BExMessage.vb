''' <summary>
''' One message of the backend or of the front end: its type, message class (Arbgb), number, text
''' and the four variables of its long text.
''' </summary>
Public Class BExMessage

    ''' <summary>
    ''' The message types, ordered by severity. The backend's one-letter types map onto them
    ''' (S, I, W, E, A, X); the other names are the spellings the add-in uses for the same types.
    ''' </summary>
    Public Enum MessageType
        Unknown = 0
        Success = 1
        CorrectlyCompleted = Success
        meSuc = Success
        Information = 2
        Info = Information
        InfoMessage = Information
        meInf = Information
        BExInfo = Information
        Warning = 3
        eWarning = Warning
        meWrn = Warning
        BExWarning = Warning
        [Error] = 4
        Err = [Error]
        Error_ = [Error]
        eError = [Error]
        meErr = [Error]
        ErrorMessage = [Error]
        Erroneous = [Error]
        BExError = [Error]
        Failure = [Error]
        FatalError = [Error]
        Int = [Error]
        Termination = 5
        Abort = Termination
        Abend = Termination
        Exeption = Termination
        meUkn = Termination
        Cancelled = Termination
        ErrorInWebWindow = Termination
        Critical = 6
        EX = Critical
    End Enum

    Private ReadOnly pMsgTy As MessageType
    Private ReadOnly pArbgb As String
    Private ReadOnly pTextNR As String
    Private ReadOnly pText As String
    Private ReadOnly pVariables() As String

    Friend Sub New(ByVal iText As String, ByVal iMsgTy As MessageType, ByVal iTextNR As String, _
                   ByVal iArbgb As String, ByVal iMSGV1 As String, ByVal iMSGV2 As String, ByVal iMSGV3 As String, ByVal iMSGV4 As String)
        pText = If(iText, "")
        pMsgTy = iMsgTy
        pTextNR = If(iTextNR, "")
        pArbgb = If(iArbgb, "")
        pVariables = New String() {If(iMSGV1, ""), If(iMSGV2, ""), If(iMSGV3, ""), If(iMSGV4, "")}
    End Sub

    ''' <summary>A message of the backend's message table.</summary>
    Friend Sub New(ByVal iMessage As Communication.RSR_XLS_RFC.BICS_PROV_MESSAGE)
        Me.New(iMessage.Text, TypeOfLetter(iMessage.Msgty), iMessage.Msgno, iMessage.Msgid, _
               iMessage.Msgv1, iMessage.Msgv2, iMessage.Msgv3, iMessage.Msgv4)
    End Sub

    Friend Shared Function TypeOfLetter(ByVal iMsgty As String) As MessageType
        Select Case UCase(Trim(iMsgty))
            Case "S"
                Return MessageType.Success
            Case "I"
                Return MessageType.Information
            Case "W"
                Return MessageType.Warning
            Case "E"
                Return MessageType.Error
            Case "A"
                Return MessageType.Termination
            Case "X"
                Return MessageType.Critical
            Case Else
                Return MessageType.Unknown
        End Select
    End Function

    Public ReadOnly Property MsgTy() As MessageType
        Get
            Return pMsgTy
        End Get
    End Property

    ''' <summary>The message class.</summary>
    Public ReadOnly Property Arbgb() As String
        Get
            Return pArbgb
        End Get
    End Property

    ''' <summary>The message number in its class.</summary>
    Public ReadOnly Property TextNR() As String
        Get
            Return pTextNR
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return pText
        End Get
    End Property

    Public ReadOnly Property MSGV1() As String
        Get
            Return pVariables(0)
        End Get
    End Property

    Public ReadOnly Property MSGV2() As String
        Get
            Return pVariables(1)
        End Get
    End Property

    Public ReadOnly Property MSGV3() As String
        Get
            Return pVariables(2)
        End Get
    End Property

    Public ReadOnly Property MSGV4() As String
        Get
            Return pVariables(3)
        End Get
    End Property

End Class
