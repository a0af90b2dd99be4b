' Checks whether a named function exists on a remote system through one generated function-group
' client that every SUNIrfc instance shares. The constructor runs Init, which creates that client.
' Setting SAPConnection then copies the connection's NCoDestination onto it, and FUNCTION_EXISTS
' passes its call to it. Because the client is shared, a connection set on one instance applies to
' all of them.
Imports dramevel.bi.et.Communication.SUNI

Public Enum Application
    ANA
    QD
    RD
    WAD
    OS
    SEL
    XLA
End Enum

Public Class SUNIrfc
    Implements ISUNI


#Region "Variables"

    ''' <summary>
    ''' Shared by all instances and created only once, inside Init.
    ''' </summary>
    Private Shared mFUGR As BExGeneratedSUNI
    Private Shared mConnection As BExSAPConnection

#End Region 'Variables

#Region "Properties"

    Private Function pFUGR() As BExGeneratedSUNI
        Return mFUGR
    End Function

    Public Property SAPConnection() As BExSAPConnection Implements ISUNI.SAPConnection
        Get
            Return mConnection
        End Get
        Set(ByVal value As BExSAPConnection)
            mConnection = value
            ' A Nothing connection also clears the client's destination, so the client does not
            ' keep the previous one.
            If value Is Nothing Then
                mFUGR.NCoDestination = Nothing
            Else
                mFUGR.NCoDestination = mConnection.NCoDestination
            End If
        End Set
    End Property

#End Region 'Properties

#Region "Public Members"

    Friend Sub New()
        Init()
    End Sub


#End Region 'Public Members

#Region "Public Methods"

    Friend Shared Sub Init()
        ' Locking on the type means constructors running at the same time create only one client.
        SyncLock GetType(SUNIrfc)
            If mFUGR Is Nothing Then
                mFUGR = New BExGeneratedSUNI()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' check if the function exists
    ''' </summary>
    ''' <param name="iFuncName">Name of function as defined in SAP</param>
    ''' <returns>True if exists</returns>
    Public Function FUNCTION_EXISTS(ByVal iFuncName As String) As Boolean Implements ISUNI.FUNCTION_EXISTS
        ' The version outputs are collected but not used here.
        Dim typeVersion As String = Nothing
        Dim importVers As String = Nothing
        Dim exportVers As String = Nothing
        Dim tableVers As String = Nothing

        Dim result As Boolean
        Try
            result = pFUGR.FUNCTION_EXISTS(iFuncName, typeVersion, importVers, exportVers, tableVers)
            If Not result Then
                Trace.WriteLine("SUNIrfc.FUNCTION_EXISTS: " & iFuncName & " does not exists")
                Trace.Flush()
            End If
        Catch ex As System.Exception
            Trace.WriteLine("SUNIrfc.FUNCTION_EXISTS: " & ex.Message & vbCr & ex.StackTrace)
            Trace.Flush()
            ' If the handler returns instead of throwing, the method reports False.
            BExRfcErrorHandling.ThrowBExRfcException(ex)
            result = False
        End Try
        Return result
    End Function

#End Region 'Public Methods

End Class
