Namespace Global.dramevel.bi.et.analyzer.api

    ''' <summary>
    ''' Named values, each name holding a value per index (0, 1, ...). ToString gives the XML
    ''' parameter string that the backend's net interface reads; FromString reads it back.
    ''' </summary>
    Public Class BExParameter
        Private ReadOnly mNames As New List(Of String)
        Private ReadOnly mValues As New Dictionary(Of String, SortedList)

        ''' <summary>A name with its value at index 0.</summary>
        Public Sub Add(ByVal iName As String, ByVal iValue As Object)
            Add(iName, 0, iValue)
        End Sub

        ''' <summary>A name with its value at the given index (0 when left out); the same name and index again replaces the value.</summary>
        Public Sub Add(ByVal iName As String, Optional ByVal iIndex As Object = 0, Optional ByVal iValue As Object = Nothing)
            If Not mValues.ContainsKey(iName) Then
                mNames.Add(iName)
                mValues.Add(iName, New SortedList)
            End If
            If iValue Is Nothing Then iValue = String.Empty
            mValues(iName)(CInt(iIndex)) = CStr(iValue)
        End Sub

        Public Function Exist(ByVal iName As String) As Boolean
            Return mValues.ContainsKey(iName)
        End Function

        ''' <summary>The value of a name at an index; String.Empty when there is none.</summary>
        Default Public ReadOnly Property Item(ByVal iName As String, Optional ByVal iIndex As Integer = 0) As String
            Get
                If Not mValues.ContainsKey(iName) OrElse Not mValues(iName).ContainsKey(iIndex) Then Return String.Empty
                Return CStr(mValues(iName)(iIndex))
            End Get
        End Property

        ''' <summary>Index -> value of a name, in index order; empty when the name is missing.</summary>
        Public Function ItemList(ByVal iName As String) As IDictionary
            If mValues.ContainsKey(iName) Then Return mValues(iName)
            Return New SortedList
        End Function

        Public Overrides Function ToString() As String
            Dim lXml As New System.Text.StringBuilder("<PARAMETERS>")
            For Each lName As String In mNames
                For Each lEntry As DictionaryEntry In mValues(lName)
                    lXml.Append("<PARAMETER NAME=""").Append(System.Security.SecurityElement.Escape(lName)) _
                        .Append(""" INDEX=""").Append(lEntry.Key).Append(""">") _
                        .Append(System.Security.SecurityElement.Escape(CStr(lEntry.Value))).Append("</PARAMETER>")
                Next
            Next
            Return lXml.Append("</PARAMETERS>").ToString
        End Function

        Public Shared Function FromString(ByVal iXml As String) As BExParameter
            Dim lParameter As New BExParameter
            Dim lDocument As New System.Xml.XmlDocument
            lDocument.LoadXml(iXml)
            For Each lNode As System.Xml.XmlElement In lDocument.DocumentElement.SelectNodes("PARAMETER")
                lParameter.Add(lNode.GetAttribute("NAME"), CInt(lNode.GetAttribute("INDEX")), lNode.InnerText)
            Next
            Return lParameter
        End Function
    End Class

End Namespace
