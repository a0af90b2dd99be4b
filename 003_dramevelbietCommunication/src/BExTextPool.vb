Imports System.IO
Imports dramevel.bi.et.common

''' <summary>
''' The backend's texts in the logon language: report texts (a report and a key) and messages (a
''' message class and a number, with an optional long text). Each report or message class is asked
''' from the backend once (net interface command GET_TEXTPOOL) and kept, in memory and in a cache
''' file, so that the texts are there before the next logon too. Where the backend has no text, the
''' caller's default is used. &amp;1 .. &amp;9 in a text are replaced by the arguments.
''' </summary>
Public Class BExTextPool

    Private Shared mPool As Xml.XmlDocument

    Private Shared ReadOnly Property CacheFile As String
        Get
            Return Path.Combine(Path.GetTempPath, "BW", "COMMON", "UserSettings", "BExTextPool.xml")
        End Get
    End Property

    ''' <summary>Loads the cache file of the last session; False when there is none.</summary>
    Public Shared Function IsCacheFileAvailable() As Boolean
        SyncLock GetType(BExTextPool)
            If mPool Is Nothing AndAlso File.Exists(CacheFile) Then
                Try
                    mPool = New Xml.XmlDocument
                    mPool.Load(CacheFile)
                Catch ex As Exception
                    BExTrace.WriteException("BExTextPool.IsCacheFileAvailable: ", ex)
                    mPool = Nothing
                End Try
            End If
            Return mPool IsNot Nothing
        End SyncLock
    End Function

    ''' <summary>After a logon: texts of another language or server version are dropped and asked again.</summary>
    Public Shared Sub CheckAfterLogin(ByVal iServerVersion As String, ByVal iLanguage As String, ByVal itControlTexts As RZX0.RSZ_X_CONTROL_TEXTTable)
        SyncLock GetType(BExTextPool)
            IsCacheFileAvailable()
            If mPool Is Nothing OrElse mPool.DocumentElement.GetAttribute("LANGUAGE") <> iLanguage _
               OrElse mPool.DocumentElement.GetAttribute("VERSION") <> iServerVersion Then
                mPool = New Xml.XmlDocument
                mPool.AppendChild(mPool.CreateElement("TEXTPOOL"))
                mPool.DocumentElement.SetAttribute("LANGUAGE", iLanguage)
                mPool.DocumentElement.SetAttribute("VERSION", iServerVersion)
            End If
        End SyncLock
    End Sub

    ''' <summary>The TEXT element of a report or message class, asked from the backend when it is not known yet.</summary>
    Private Shared Function TextElement(ByVal iObject As String, ByVal iKey As String) As Xml.XmlElement
        SyncLock GetType(BExTextPool)
            Dim lObject As Xml.XmlElement = Nothing
            If mPool IsNot Nothing Then lObject = FindChild(mPool.DocumentElement, "OBJECT", "NAME", iObject)
            If lObject Is Nothing AndAlso mPool IsNot Nothing AndAlso CommunicationFactory.Connected Then
                Try
                    Dim lParameter As New BExParameter
                    Dim lReply As String = Nothing
                    Dim lMessages As RSR_XLS_RFC.BICS_PROV_T_MESSAGE = Nothing
                    lParameter.Add("APPLICATION", "SERVICES")
                    lParameter.Add("CMD", "GET_TEXTPOOL")
                    lParameter.Add("OBJECT", iObject)
                    CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParameter.ToString, lReply, Nothing, lMessages, Nothing)
                    Dim lDocument As New Xml.XmlDocument
                    lDocument.LoadXml(BExFileServices.StripBOM(lReply))
                    lObject = CType(mPool.ImportNode(lDocument.DocumentElement, True), Xml.XmlElement)
                    mPool.DocumentElement.AppendChild(lObject)
                    Directory.CreateDirectory(Path.GetDirectoryName(CacheFile))
                    mPool.Save(CacheFile)
                Catch ex As Exception
                    BExTrace.WriteException("BExTextPool: texts of " & iObject & " not available: ", ex)
                End Try
            End If
            If lObject Is Nothing Then Return Nothing
            Return FindChild(lObject, "TEXT", "KEY", iKey)
        End SyncLock
    End Function

    Private Shared Function FindChild(ByVal iParent As Xml.XmlElement, ByVal iName As String, ByVal iAttribute As String, ByVal iValue As String) As Xml.XmlElement
        For Each lChild As Xml.XmlNode In iParent.ChildNodes
            If lChild.Name = iName AndAlso CType(lChild, Xml.XmlElement).GetAttribute(iAttribute) = iValue Then Return CType(lChild, Xml.XmlElement)
        Next
        Return Nothing
    End Function

    Private Shared Function Substitute(ByVal iText As String, ByVal iArguments() As String) As String
        If iText Is Nothing OrElse iArguments Is Nothing Then Return iText
        For i As Integer = iArguments.Length To 1 Step -1
            iText = iText.Replace("&" & i.ToString, iArguments(i - 1))
        Next
        Return iText
    End Function

    ''' <summary>A text of a report (text element iKey), or iDefault.</summary>
    Public Shared Function BWTextReport(ByVal iReport As String, ByVal iKey As String, ByVal iDefault As String, ByVal ParamArray iArguments() As String) As String
        Dim lText As Xml.XmlElement = TextElement(iReport, iKey)
        If lText Is Nothing Then Return Substitute(iDefault, iArguments)
        Return Substitute(lText.InnerText, iArguments)
    End Function

    ''' <summary>The short text of a message, or iDefault; eDocuExists tells whether it has a long text.</summary>
    Public Shared Function BWMessage(ByVal iMessageClass As String, ByVal iNumber As String, ByVal iDefault As String, ByRef eDocuExists As Boolean, ByVal ParamArray iArguments() As String) As String
        Dim lText As Xml.XmlElement = TextElement(iMessageClass, iNumber)
        eDocuExists = lText IsNot Nothing AndAlso lText.GetAttribute("LONGTEXT") <> ""
        If lText Is Nothing Then Return Substitute(iDefault, iArguments)
        Return Substitute(lText.InnerText, iArguments)
    End Function

    ''' <summary>The long text of a message; the message's own text when it has none.</summary>
    Public Shared Function BWMessageLongText(ByVal iMessageClass As String, ByVal iNumber As String, ByVal iText As String, ByVal iArguments() As String) As String
        Dim lText As Xml.XmlElement = TextElement(iMessageClass, iNumber)
        If lText Is Nothing OrElse lText.GetAttribute("LONGTEXT") = "" Then Return iText
        Return Substitute(lText.GetAttribute("LONGTEXT"), iArguments)
    End Function

End Class
