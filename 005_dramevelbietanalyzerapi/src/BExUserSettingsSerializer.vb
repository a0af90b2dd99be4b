Imports System.Xml.Serialization

''' <summary>Reads and writes the user settings (UserSettings) as XML.</summary>
Public Class BExUserSettingsSerializer
    Inherits XmlSerializer

    Public Sub New()
        MyBase.New(GetType(UserSettings))
    End Sub

End Class
