Imports SAP.Middleware.Connector

''' <summary>
''' Keeps the one stateful backend session of a logon: every function module call of the add-in
''' runs in the session set here.
''' </summary>
Public Class BExRfcSessionProvider
    Implements ISessionProvider

    ''' <summary>
    ''' The session id handed to the connector for every call; it is Nothing until SetSession runs
    ''' and after DestroySession clears it.
    ''' </summary>
    Private mSessionID As String

    Public Event SessionChanged As RfcSessionManager.SessionChangeHandler Implements ISessionProvider.SessionChanged

    Public Sub SetSession(ByVal iSessionID As String)
        mSessionID = iSessionID
    End Sub

    ''' <summary>
    ''' A fresh id as 32 hex digits without dashes; it is not stored, so GetCurrentSession still
    ''' returns the id set by SetSession.
    ''' </summary>
    Public Function CreateSession() As String Implements ISessionProvider.CreateSession
        Return Guid.NewGuid.ToString("N")
    End Function

    Public Function GetCurrentSession() As String Implements ISessionProvider.GetCurrentSession
        Return mSessionID
    End Function

    Public Sub ContextStarted() Implements ISessionProvider.ContextStarted
    End Sub

    Public Sub ContextFinished() Implements ISessionProvider.ContextFinished
    End Sub

    Public Sub PassivateSession(ByVal iSessionID As String) Implements ISessionProvider.PassivateSession
    End Sub

    Public Sub ActivateSession(ByVal iSessionID As String) Implements ISessionProvider.ActivateSession
    End Sub

    ''' <summary>
    ''' Only the current id is cleared; destroying any other id changes nothing.
    ''' </summary>
    Public Sub DestroySession(ByVal iSessionID As String) Implements ISessionProvider.DestroySession
        If iSessionID = mSessionID Then mSessionID = Nothing
    End Sub

    Public Function IsAlive(ByVal iSessionID As String) As Boolean Implements ISessionProvider.IsAlive
        ' Nothing is never alive, even when no session is set.
        Return iSessionID IsNot Nothing AndAlso iSessionID = mSessionID
    End Function

    ''' <summary>
    ''' SessionChanged is declared but never raised here, which matches this False.
    ''' </summary>
    Public Function ChangeEventsSupported() As Boolean Implements ISessionProvider.ChangeEventsSupported
        Return False
    End Function

End Class
