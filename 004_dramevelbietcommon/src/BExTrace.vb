''' <summary>
''' The trace of the add-in: lines go to System.Diagnostics.Trace, each prefixed with the
''' application's name; StartTrace / EndTrace write a step and its elapsed time.
''' </summary>
Public Class BExTrace
    Private Shared ReadOnly mStarts As New Dictionary(Of String, Long)
    Private Shared mDepth As Integer

    ''' <summary>The name of the running application (the front-end tool sent to the backend).</summary>
    Public Shared ReadOnly Property APPPrefix As String
        Get
            Return EntryAssembly.GetName.Name
        End Get
    End Property

    Public Shared Function GetEntryAssemblyFileVersion() As String
        Return FileVersionInfo.GetVersionInfo(EntryAssembly.Location).FileVersion
    End Function

    Private Shared Function EntryAssembly() As System.Reflection.Assembly
        Dim lAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly
        If lAssembly Is Nothing Then lAssembly = GetType(BExTrace).Assembly
        Return lAssembly
    End Function

    Public Shared Sub WriteLine(ByVal iText As String)
        Trace.WriteLine(APPPrefix & ": " & New String(" "c, 2 * mDepth) & iText)
    End Sub

    Public Shared Sub WriteException(ByVal iText As String, ByVal iException As Exception)
        WriteLine(iText & iException.ToString)
    End Sub

    ''' <summary>Starts a step; a user interaction (iNewInteraction) is set off by a separator line.</summary>
    Public Shared Sub StartTrace(ByVal iName As String, ByVal iNewInteraction As Boolean)
        SyncLock mStarts
            If iNewInteraction Then WriteLine(New String("-"c, 40))
            WriteLine("> " & iName)
            mStarts(iName) = DateTime.Now.Ticks
            mDepth += 1
        End SyncLock
    End Sub

    Public Shared Sub EndTrace(ByVal iName As String)
        SyncLock mStarts
            If mDepth > 0 Then mDepth -= 1
            Dim lStart As Long
            If mStarts.TryGetValue(iName, lStart) Then
                mStarts.Remove(iName)
                WriteLine("< " & iName & ": " & ((DateTime.Now.Ticks - lStart) \ TimeSpan.TicksPerMillisecond).ToString & " ms")
            Else
                WriteLine("< " & iName)
            End If
        End SyncLock
    End Sub

End Class
