Imports dramevel.bi.et.Communication.RSR_XLS_RFC
''' <summary>
''' Wraps the generated proxy for the net interface, which runs the add-in's XML commands. The
''' connection fields are Shared across all instances.
''' </summary>
Friend Class RSR_XLS_RFCrfc
    Implements IRSR_XLS_RFC

    Private Shared mConnection As BExSAPConnection
    Private Shared mFUGR As BExGeneratedRSR_XLS_RFC

    Private Function pFUGR() As BExGeneratedRSR_XLS_RFC
        Return mFUGR
    End Function

    Public Property SAPConnection() As BExSAPConnection Implements IRSR_XLS_RFC.SAPConnection
        Get
            Return mConnection
        End Get
        Set(ByVal value As BExSAPConnection)
            mConnection = value
            If value Is Nothing Then
                mFUGR.NCoDestination = Nothing
            Else
                mFUGR.NCoDestination = mConnection.NCoDestination
            End If
        End Set
    End Property

    Friend Sub New()
        Init()
    End Sub

    Friend Shared Sub Init()
        SyncLock GetType(RSR_XLS_RFCrfc)
            If mFUGR Is Nothing Then
                mFUGR = New BExGeneratedRSR_XLS_RFC()
            End If
        End SyncLock
    End Sub

    Public Sub InitPrepare() Implements IRSR_XLS_RFC.InitPrepare
    End Sub

    ''' <summary>
    ''' The statistic info, when it is a table, travels along as the statistic events of the call.
    ''' </summary>
    Public Sub RSR_NET_INTERFACE(ByVal iParameter As String, ByRef eString As String, ByRef cBinary() As Byte, ByRef etMessages As BICS_PROV_T_MESSAGE, ByVal iStatisticInfo As Object) Implements IRSR_XLS_RFC.RSR_NET_INTERFACE
    'This RfcCall is generated from Function module RSR_NET_INTERFACE
        If etMessages Is Nothing Then
            etMessages = New BICS_PROV_T_MESSAGE
        End If
        Try
            pFUGR.RSR_NET_INTERFACE(iParameter, eString, cBinary, etMessages, TryCast(iStatisticInfo, BExTable))
        Catch ex As Exception
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ends a statistics step: the events collected so far go to the backend, which keeps them, and
    ''' the collection starts again empty.
    ''' </summary>
    Public Sub StatisticStepClose(ByVal iStatisticInfo As Object, ByVal iOther As Object) Implements IRSR_XLS_RFC.StatisticStepClose
        Dim lParameter As New BExParameter
        Dim lResult As String = Nothing
        Dim lMessages As BICS_PROV_T_MESSAGE = Nothing
        lParameter.Add("APPLICATION", "SERVICES")
        lParameter.Add("CMD", "STAT_STEP_CLOSE")
        RSR_NET_INTERFACE(lParameter.ToString, lResult, Nothing, lMessages, iStatisticInfo)
        If TypeOf iStatisticInfo Is IList Then CType(iStatisticInfo, IList).Clear()
    End Sub

End Class
