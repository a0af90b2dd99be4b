Option Explicit On

Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExTheme

Partial Public Class BExExcelApplication
    Inherits BExApplication


    'Constant  for interop excel apps (extra special)

    '------------------------------------------------------------------------------------------------------------------------------------------------
    'used for the XML  string
    '------------------------------------------------------------------------------------------------------------------------------------------------
    'the XML string is stored in a shape of the repository sheet
    'the sheet name is a constant

    'used to store the xml string as a script in the repository sheet

    'Constant  for Excel 2007 interop excel apps

    'namespace used for the custom xml parts
    Private Const cAPPLICATION_XML_NAMESPACE As String = "http://www.sap.com/ip/bi/bexanalyzer/excel/application"

    'Returns list of existing BEx Style Objects in Excel 
    ' to support selecties for formats tab in conditional formats
    ' formats as used in BEx Analyzer are listed
    Friend Shared ReadOnly Property StyleList() As Collections.IList
        Get
            ' Each call builds a new list, so callers may change it without affecting each other.
            Dim lStyleList As New ArrayList
            lStyleList.Add(BExStyle.SAPBEXaggData)
            lStyleList.Add(BExStyle.SAPBEXaggDataEmph)
            lStyleList.Add(BExStyle.SAPBEXaggItem)
            lStyleList.Add(BExStyle.SAPBEXchaText)
            lStyleList.Add(BExStyle.SAPBEXexcBad7)
            lStyleList.Add(BExStyle.SAPBEXexcBad8)
            lStyleList.Add(BExStyle.SAPBEXexcBad9)
            lStyleList.Add(BExStyle.SAPBEXexcCritical4)
            lStyleList.Add(BExStyle.SAPBEXexcCritical5)
            lStyleList.Add(BExStyle.SAPBEXexcCritical6)
            lStyleList.Add(BExStyle.SAPBEXexcGood1)
            lStyleList.Add(BExStyle.SAPBEXexcGood2)
            lStyleList.Add(BExStyle.SAPBEXexcGood3)
            lStyleList.Add(BExStyle.SAPBEXfilterDrill)
            lStyleList.Add(BExStyle.SAPBEXfilterItem)
            lStyleList.Add(BExStyle.SAPBEXfilterText)
            lStyleList.Add(BExStyle.SAPBEXformats)
            lStyleList.Add(BExStyle.SAPBEXheaderItem)
            lStyleList.Add(BExStyle.SAPBEXheaderText)
            lStyleList.Add(BExStyle.SAPBEXHLevel0)
            lStyleList.Add(BExStyle.SAPBEXHLevel1)
            lStyleList.Add(BExStyle.SAPBEXHLevel2)
            lStyleList.Add(BExStyle.SAPBEXHLevel3)
            lStyleList.Add(BExStyle.SAPBEXstdData)
            lStyleList.Add(BExStyle.SAPBEXstdDataEmph)
            lStyleList.Add(BExStyle.SAPBEXstdItem)
            lStyleList.Add(BExStyle.SAPBEXtitle)
            lStyleList.Add(BExStyle.SAPBEXresDataEmph)
            lStyleList.Add(BExStyle.SAPBEXundefined)
            lStyleList.Add(BExStyle.SAPBEXstdItemX)
            lStyleList.Add(BExStyle.SAPBEXresData)
            lStyleList.Add(BExStyle.SAPBEXresItem)

            Return lStyleList
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the XLDESK client window is missing, and an empty array when no
    ''' workbook window matches. Each window is found through a temporary unique caption.
    ''' </summary>
    Friend ReadOnly Property SubWindowHandleList() As Integer()
        Get
            Dim lHandleList As New ArrayList
            Dim lWorksheetName As String = GetWorkbookWindowName()

            ' Excel's workbook windows are children of the XLDESK client window, so the search
            ' starts under the application window.
            Dim lRootHandle As Integer = BExWinAPI.FindWindowEx(Hwnd, 0, "XLDESK", "")
            If lRootHandle = 0 Then
                Return Nothing
            End If

            For Each lWindow In Workbook.Windows
                Dim lSubWindowHandle As Integer = 0

                Dim lCaptionTemp As String
                Dim lCaption As String
                Dim lExceptionOccured As Boolean = False
                lCaptionTemp = lWindow.caption
                Try
                    ' A fresh 25-character GUID caption makes the title match below find exactly
                    ' this window, even when other windows share its caption. If setting it
                    ' throws, the unchanged caption is used for the lookup.
                    lWindow.caption = BExGUID.GetGuid25()
                Catch lException As System.Runtime.InteropServices.COMException
                    lExceptionOccured = True
                End Try
                ' Read back from Excel so the lookup uses whatever caption the window really
                ' carries.
                lCaption = lWindow.caption

                'first look only for the window
                lSubWindowHandle = BExWinAPI.FindWindowEx(lRootHandle, 0, lWorksheetName, lCaption)

                If lSubWindowHandle <> 0 Then
                    lHandleList.Add(lSubWindowHandle)
                End If

                ' The original caption is put back only when the temporary one was actually set.
                If Not lExceptionOccured Then
                    lWindow.caption = lCaptionTemp
                End If


            Next
            ' ToArray with Int32 gives a typed array, so the cast to Integer() holds.
            Return CType(lHandleList.ToArray(GetType(Int32)), Integer())
        End Get
    End Property


    Protected Overrides ReadOnly Property PageDefinition() As String
        Get
            ' Same value as SerString, so Nothing when the workbook has no repository sheet.
            Return SerString
        End Get
    End Property

    Private Shared ReadOnly Property IsBexStyle(ByVal iStyleName As String) As Boolean
        Get
            ' Select Case on strings matches exact case under the default binary compare.
            Select Case iStyleName
                Case "SAPBEXaggData"
                    Return True
                Case "SAPBEXaggDataEmph"
                    Return True
                Case "SAPBEXaggItem"
                    Return True
                Case "SAPBEXchaText"
                    Return True
                Case "SAPBEXexcBad7"
                    Return True
                Case "SAPBEXexcBad8"
                    Return True
                Case "SAPBEXexcBad9"
                    Return True
                Case "SAPBEXexcCritical4"
                    Return True
                Case "SAPBEXexcCritical5"
                    Return True
                Case "SAPBEXexcCritical6"
                    Return True
                Case "SAPBEXexcGood1"
                    Return True
                Case "SAPBEXexcGood2"
                    Return True
                Case "SAPBEXexcGood3"
                    Return True
                Case "SAPBEXfilterDrill"
                    Return True
                Case "SAPBEXfilterItem"
                    Return True
                Case "SAPBEXfilterText"
                    Return True
                Case "SAPBEXformats"
                    Return True
                Case "SAPBEXheaderItem"
                    Return True
                Case "SAPBEXheaderText"
                    Return True
                Case "SAPBEXHLevel0"
                    Return True
                Case "SAPBEXHLevel1"
                    Return True
                Case "SAPBEXHLevel2"
                    Return True
                Case "SAPBEXHLevel3"
                    Return True
                Case "SAPBEXstdData"
                    Return True
                Case "SAPBEXstdDataEmph"
                    Return True
                Case "SAPBEXstdItem"
                    Return True
                Case "SAPBEXtitle"
                    Return True
                Case "SAPBEXresDataEmph"
                    Return True
                Case "SAPBEXundefined"
                    Return True
                Case "SAPBEXstdItemX"
                    Return True
                Case "SAPBEXresData"
                    Return True
                Case "SAPBEXresItem"
                    Return True
            End Select
            Return False
        End Get
    End Property

    'new as per 2.36
    'this shape contains the serialized class definition
    'it can be contained in a workbook to provide individual application definitions per workbook
    Public Property SerString() As String
        Get
            'First try a sheet BExRepositorySheet
            'First look if there is the XML in a script (that is supported for xls)
            Dim lSerString As String

            ' Without a repository sheet no storage is tried, not even the workbook's XML parts.
            Dim lRepositorySheet As Object = RepositorySheet
            If lRepositorySheet Is Nothing Then
                Return Nothing
            End If

            lSerString = Nothing
            If IsXlsWorkbookFormat() Then
                'now we try if there is a script called "BExApplication"
                Dim lScript As Object
                ' The first script whose Id matches wins.
                For Each lScript In lRepositorySheet.Scripts
                    If lScript.Id = cRepositoryScript Then
                        Try

                            lSerString = lScript.ScriptText

                        Catch ex As OutOfMemoryException
                            BExExcelTraceListener.WriteExceptionToTrace(ex)
                            ' An empty string, not Nothing, so the shape and XML part storage are
                            ' not tried after this failure.
                            Return ""
                        End Try
                        Exit For
                    End If
                Next
                ' An empty script text still returns here; only a missing script falls through.
                If Not lSerString Is Nothing Then
                    Return lSerString
                End If
            End If

            'next try it in the shape as before
            If Properties.UseOptimizeStorage Then
                ' Optimized storage reads the XML part first and the shape second. Otherwise the
                ' order is reversed, so either store can serve as fallback.
                lSerString = GetSerializeTextFromXmlParts()
                If lSerString Is Nothing Then
                    lSerString = GetSerializeTextFromTextFrame2(lRepositorySheet)
                End If
            Else
                lSerString = GetSerializeTextFromTextFrame2(lRepositorySheet)
                If lSerString Is Nothing Then
                    lSerString = GetSerializeTextFromXmlParts()
                End If
            End If

            Return lSerString
        End Get
        Set(ByVal Value As String)

            Dim lRepositorySheet As Object = RepositorySheet
            If lRepositorySheet Is Nothing Then
                lRepositorySheet = RepositorySheet
            End If

            If lRepositorySheet Is Nothing Then
                Return
            End If

            If IsXlsWorkbookFormat() Then
                'first try to store the xml string in a script
                Dim lScriptExists As Boolean = False
                Dim lScript As Object = Nothing
                For Each lScript In lRepositorySheet.Scripts
                    If lScript.Id = cRepositoryScript Then
                        lScriptExists = True
                        Exit For
                    End If
                Next

                If lScriptExists Then
                    lScript.ScriptText = Value
                Else
                    Try
                        ' If Add throws, the value is not written to a script here.
                        lScript = lRepositorySheet.Scripts.Add(, BExConnect.BExMsoScriptLocation.msoScriptLocationInBody, BExConnect.BExMsoScriptLanguage.msoScriptLanguageOther, cRepositoryScript)
                        lScript.ScriptText = Value
                    Catch ex As System.UnauthorizedAccessException
                        BExExcelTraceListener.WriteExceptionToTrace(ex)
                        Trace.WriteLine("BExExcelapplication.SerString: Exception at lRepositorySheet.Scripts.Add")
                        lScript = Nothing
                        'now there is no possibility to store the data in the sheet
                    End Try
                End If


                ' Once a script holds the value, neither the XML part nor the shape is touched.
                If lScript IsNot Nothing Then
                    Return
                End If
            End If


            If True Then
                'now as the sheet can not be added (this is a bug of Microsoft Excel 2007 Beta) 
                'set the string in the xml parts of the workbook
                SetSerializeTextInXmlParts(Value)

                'after is is set in the xml parts
                'delete a possible old data in TextFrame2
                DeleteSerializeTextInTextFrame2(lRepositorySheet)

            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets the Repository Text from a shape of TextFrame2
    ''' </summary>
    ''' <param name="iRepositorySheet">the Repository Sheet containing the shape</param>
    Private Function GetSerializeTextFromTextFrame2(ByVal iRepositorySheet As Object) As String

        Dim lShapeText As String
        Dim lShape As Object

        If iRepositorySheet Is Nothing Then
            Return Nothing
        End If

        lShapeText = Nothing
        lShape = Nothing
        ' The shape carries the same name as the repository sheet constant. Nothing is returned
        ' when no such shape exists.
        For Each lShape In RepositorySheet.Shapes
            If lShape.Name = cRepositorySheet Then
                lShapeText = lShape.TextFrame2.TextRange.Text
                Exit For
            End If
        Next

        Return lShapeText
    End Function

    ''' <summary>
    ''' Sets the Repository Text in a shape of TextFrame2
    ''' </summary>
    ''' <param name="iRepositorySheet">the Repository Sheet containing the shape</param>
    ''' <remarks>
    ''' Now this implementation is used for development and test reasons to be able to view the REP String</remarks>
    Private Sub SetSerializeTextInTextFrame2(ByVal iRepositorySheet As Object, ByVal iValue As String)

        Dim lRepositorySheetExists As Boolean

        If iRepositorySheet Is Nothing Then
            Return
        End If

        ' Nothing leaves an existing shape unchanged instead of clearing it.
        If iValue Is Nothing Then
            Return
        End If


        lRepositorySheetExists = False
        Dim lShape As Object = Nothing
        For Each lShape In iRepositorySheet.Shapes
            If lShape.name = cRepositorySheet Then
                lRepositorySheetExists = True
                Exit For
            End If
        Next

        ' shape exists then set text else create new shape and set text
        If lRepositorySheetExists = True Then
            lShape.TextFrame2.TextRange.Text = iValue
        Else ' shape given does not exist
            ' A small hidden shape is enough, since it only carries text.
            Dim lNewShape As Object = iRepositorySheet.Shapes.AddShape(cMsoShapeRectangle, 5, 5, 5, 5)
            lNewShape.Name = cRepositorySheet
            lNewShape.Visible = False
            lNewShape.TextFrame2.TextRange.Text = iValue
            lNewShape = Nothing

        End If

    End Sub
    Private Sub DeleteSerializeTextInTextFrame2(ByVal iRepositorySheet As Object)

        Dim lRepositorySheetExists As Boolean

        If iRepositorySheet Is Nothing Then
            Return
        End If

        lRepositorySheetExists = False
        Dim lShape As Object = Nothing
        For Each lShape In iRepositorySheet.Shapes
            If lShape.name = cRepositorySheet Then
                lRepositorySheetExists = True
                Exit For
            End If
        Next

        ' shape exists then delete it
        If lRepositorySheetExists = True Then
            lShape.Delete()
        End If

    End Sub
    Private Function GetSerializeTextFromXmlParts() As String
        Dim lShapeText As String
        Dim lCustomXMLParts As Object = Nothing

        Try
            ' Late-bound call; when the workbook object has no CustomXMLParts member, no XML part
            ' storage is assumed.
            lCustomXMLParts = Workbook.CustomXMLParts.SelectByNamespace(cAPPLICATION_XML_NAMESPACE)
        Catch ex As MissingMemberException
            Return Nothing
        End Try

        If lCustomXMLParts.Count = 0 Then
            Return Nothing
        End If

        ' More than one part in the namespace is treated as no stored value.
        If lCustomXMLParts.Count > 1 Then
            'since excel only saves parts in the same namespace once
            'we should not be in this block
            Return Nothing
        End If

        lShapeText = Nothing

        lShapeText = lCustomXMLParts.Item(1).XML

        If UseCompression Then
            ' The length of the wrapping start tag, 76 characters. The text starts right after
            ' "<Application" plus those 76 characters and ends before the closing tag. This relies
            ' on the tag written by the setter being exactly this long.
            Dim lOffsetStart As Integer = "<Application xmlns='http://www.sap.com/ip/bi/bexanalyzer/excel/application'>".Length
            Dim lOffset As Integer = lShapeText.IndexOf("<Application")
            lShapeText = lShapeText.Substring(lOffset + lOffsetStart)

            Dim lOffsetEnd = lShapeText.IndexOf("</Application")
            lShapeText = lShapeText.Substring(0, lOffsetEnd)
        Else
            Dim lTextRemove As String
            Dim lOffset As Integer
            Dim lBuilder As System.Text.StringBuilder = New System.Text.StringBuilder(lShapeText)

            lTextRemove = "<Application xmlns='http://www.sap.com/ip/bi/bexanalyzer/excel/application'>"
            lOffset = lShapeText.IndexOf("<Application")
            ' The removal starts where "<Application" is found, so any text before it, such as an
            ' XML declaration, is kept.
            lBuilder.Remove(lOffset, lTextRemove.Length)

            ' Index from the unchanged string minus the 76 characters already removed. For
            ' example, a closing tag at 500 sits at 424 in the builder. The opening tag must come
            ' before the closing tag.
            lOffset = lShapeText.IndexOf("</Application") - lTextRemove.Length
            lTextRemove = "</Application>"
            lBuilder.Remove(lOffset, lTextRemove.Length)

            lShapeText = lBuilder.ToString()
        End If

        Return lShapeText
    End Function

    Private Sub SetSerializeTextInXmlParts(ByVal iValue As String)

        Dim lCustomXMLParts As Object = Workbook.CustomXMLParts.SelectByNamespace(cAPPLICATION_XML_NAMESPACE)

        ' Every part in the namespace is deleted first, so after the add below at most one
        ' remains.
        If lCustomXMLParts.Count > 0 Then
            'since excel only saves parts in the same namespace once
            'we should normally not be in this block
            For Each lCustomXMLPart In lCustomXMLParts
                lCustomXMLPart.Delete()
            Next
        End If

        ' Nothing or an empty value only removes the stored part, and the getter then returns
        ' Nothing.
        If iValue IsNot Nothing AndAlso Not iValue.Equals(String.Empty) Then
            If UseCompression Then
                ' The whole value sits inside the Application element, which matches the
                ' compressed read that takes everything between the tags.
                lCustomXMLParts.Add("<?xml version=""1.0"" encoding=""utf-16""?><Application xmlns='http://www.sap.com/ip/bi/bexanalyzer/excel/application'>" + iValue + "</Application>")
            Else
                Dim lNewString As System.Text.StringBuilder = New System.Text.StringBuilder(iValue)
                ' The value must contain "<PAGE"; IndexOf returns -1 otherwise, and Insert then
                ' throws. Text before "<PAGE" stays outside the Application element.
                Dim lIndexInsert As Integer = iValue.IndexOf("<PAGE")
                lNewString.Insert(lIndexInsert, "<Application xmlns=""http://www.sap.com/ip/bi/bexanalyzer/excel/application"">")
                lNewString.Append("</Application>")
                lCustomXMLParts.Add(lNewString.ToString())
            End If
        End If
    End Sub


End Class
