Imports System.Xml.Serialization

Namespace Global.dramevel.bi.et.common

    ''' <summary>
    ''' The themes of the backend. LoadFromBackend and SaveToBackend exchange the whole collection
    ''' through the net interface (APPLICATION SERVICES, CMD GET_THEMES / SET_THEMES); a new theme
    ''' stays in the front end until it is saved, a deleted one is removed in the backend at once
    ''' (CMD DELETE_THEME).
    ''' </summary>
    Public Class BExThemes
        Private Shared ReadOnly mSerializer As New XmlSerializer(GetType(BExTheme()), New XmlRootAttribute("THEMES"))
        Private Shared ReadOnly mThemes As New List(Of BExTheme)
        Private Shared mAuthorized As Boolean

        ''' <summary>Whether the user may change the backend's themes (from the last load).</summary>
        Public Shared ReadOnly Property Authorized As Boolean
            Get
                Return mAuthorized
            End Get
        End Property

        ''' <summary>The names of the themes.</summary>
        Public Shared ReadOnly Property Themes As List(Of String)
            Get
                Return mThemes.ConvertAll(Function(t) t.Name)
            End Get
        End Property

        ''' <summary>The theme with this name; Nothing when there is none.</summary>
        Public Shared Function Theme(ByVal iName As String) As BExTheme
            Return mThemes.Find(Function(t) t.Name = iName)
        End Function

        ''' <summary>"" when iName can name a theme, else the reason why not.</summary>
        Public Shared Function CheckName(ByVal iName As String) As String
            If Not Text.RegularExpressions.Regex.IsMatch(iName, "^[A-Z0-9_]+$") Then
                Return "A theme name may contain only the letters A to Z, digits and underscores."
            End If
            Return ""
        End Function

        Public Shared Function Add(ByVal iName As String) As BExTheme
            Dim lTheme As New BExTheme(iName)
            mThemes.Add(lTheme)
            Return lTheme
        End Function

        Public Shared Sub Delete(ByVal iName As String)
            mThemes.RemoveAll(Function(t) t.Name = iName)
            If Communication.CommunicationFactory.Connected Then Send("DELETE_THEME", "THEME", iName)
        End Sub

        ''' <summary>Replaces the themes with the backend's; without a connection they stay as they are.</summary>
        Public Shared Sub LoadFromBackend()
            If Not Communication.CommunicationFactory.Connected Then Exit Sub
            Dim lDocument As New Xml.XmlDocument
            lDocument.LoadXml(BExFileServices.StripBOM(Send("GET_THEMES", Nothing, Nothing)))
            mAuthorized = lDocument.DocumentElement.GetAttribute("AUTHORIZED") = "X"
            mThemes.Clear()
            mThemes.AddRange(CType(mSerializer.Deserialize(New Xml.XmlNodeReader(lDocument)), BExTheme()))
        End Sub

        Public Shared Sub SaveToBackend()
            Dim lXml As New IO.StringWriter
            mSerializer.Serialize(lXml, mThemes.ToArray)
            Send("SET_THEMES", "THEMES", lXml.ToString)
        End Sub

        Private Shared Function Send(ByVal iCmd As String, ByVal iName As String, ByVal iValue As String) As String
            Dim lParameter As New BExParameter
            Dim lReply As String = Nothing
            Dim lMessages As Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE = Nothing
            lParameter.Add("APPLICATION", "SERVICES")
            lParameter.Add("CMD", iCmd)
            If iName IsNot Nothing Then lParameter.Add(iName, iValue)
            Communication.CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParameter.ToString, lReply, Nothing, lMessages, Nothing)
            Return lReply
        End Function
    End Class

End Namespace
