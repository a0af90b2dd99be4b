''' <summary>
''' Runs after every logon: checks that the backend accepts this front-end build (its VER_MIN_ANA
''' and VER_ACT_ANA properties against the build of the communication layer) and tells the user
''' when the front end must or should be updated.
''' </summary>
Public Class BExCheckFrontend

    Public Sub CheckFrontend(ByVal iConnection As BExSAPConnection)
        If iConnection Is Nothing Then Return
        CommunicationFactory.CheckComponentVersion(Application.ANA, GetType(BExCheckFrontend).Assembly)
    End Sub

End Class
