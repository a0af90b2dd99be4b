' Writes a data provider's text elements (author, query name, key date, variables and so on) into
' an Excel range as one row each, with an optional caption column and styles. SetAttributes reads
' the saved settings and GetAttributes writes them back. The chosen elements live in a dictionary
' keyed by element ID, and each entry is serialized as XML through the nested TextElement class.
' Rendering runs from RenderText to CreateText, which asks DisplayTextElement about each result
' element, then records the written address in pTextAddress and snapshots the cells into pContent.
' DeleteText and SetTextVisible use that address and snapshot to clear or refill the cells on mode
' switches or when the provider is offline. Settings without a serialized element list are handled
' through pDisplayTextElementsOLD until GetAttributes converts them.
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports System.Xml.Serialization

<CLSCompliant(False)> _
Public Class BExItemTextElement
    Inherits BExExcelItem

#Region " Constants "
    ''' <summary>
    ''' Element IDs of the general text elements; the constructor turns each of these into an entry
    ''' of the constant catalogue.
    ''' </summary>
    Private Const cAuthor As String = "AUTHOR"
    Private Const cLastChangedBy As String = "MODUSER"
    Private Const cInfoProvider As String = "INFOCUBE"
    Private Const cQueryTechName As String = "REPTNAME"
    Private Const cQueryDescription As String = "REPTXTLG"
    Private Const cKeyDate As String = "SRDATE"
    Private Const cChangedAt As String = "MODTIME"
    Private Const cCurrentUser As String = "SYUSER"
    Private Const cLastRefreshed As String = "SYUZEIT"
    Private Const cStatusOfData As String = "ROLLUPTIME"
    Private Const cRollupTimeFrom As String = "ROLLUPTIME_FROM"
    Private Const cRollupTimeTo As String = "ROLLUPTIME_TO"
    Private Const cRelevanceOfDataDate As String = "ROLLUP_DATE"
    Private Const cRelevanceOfDataHour As String = "ROLLUP_TIME"
    ''' <summary>
    ''' CreateText fills the view name and view description rows from DataProvider.View and
    ''' ViewText. It places each one just above the row of the query technical name or query
    ''' description element, when the view ID is selected and the view text is not empty.
    ''' </summary>
    Private Const cQueryViewTechName As String = "VIEWNAME"
    Private Const cQueryViewDescription As String = "VIEWTXT"
#End Region

#Region " Fields "
    ''' <summary>
    ''' Catalogue of general elements built by the constructor; GetAttributes uses it to convert
    ''' old-format settings when no result is available.
    ''' </summary>
    Private pConstantTextElements As System.Collections.IList = New ArrayList
    Private pAutoFit As Boolean = False
    Private pDisplayAllStaticFilters As Boolean = False
    Private pDisplayCaption As Boolean = False
    Private pDisplayFormats As Boolean = False
    ''' <summary>
    ''' Selected elements keyed by element ID, each value a TextElement with that same ID. Every
    ''' insert first removes an existing key, because Hashtable.Add throws on a duplicate key.
    ''' </summary>
    Private pDisplayTextElements As System.Collections.IDictionary = New Hashtable
    ''' <summary>
    ''' Snapshot of the item's cells taken after each write; used to refill the range when the
    ''' provider is offline or when switching back to runtime mode.
    ''' </summary>
    Private pContent As BExRange = Nothing
    ''' <summary>
    ''' Set by OnNewResultSet and cleared by GetTextValues.
    ''' </summary>
    Private pNewResult As Boolean = False
    ''' <summary>
    ''' Address of the cells last written, so clearing covers exactly those cells even after the
    ''' item's range has been resized.
    ''' </summary>
    Private pTextAddress As String = ""
    ''' <summary>
    ''' True when the loaded settings held no DISPLAY_TEXT_ELEMENTS entries. The whole parameter set
    ''' is then kept in pDisplayTextElementsOLD, where each element ID is its own key and "X" means
    ''' selected.
    ''' </summary>
    Private pOldVersion As Boolean = False
    Private pDisplayTextElementsOLD As BExParameter = Nothing
#End Region


    ''' <summary>
    ''' Returns False when the first column or the first row of the item's range is hidden, or when
    ''' reading the range raises a NullReferenceException; otherwise returns the stored flag.
    ''' </summary>
    Public Overrides ReadOnly Property AutoFitEnabled() As Boolean
        Get
            Try
                If Me.Range.Columns(1).Hidden = True Then
                    Return False
                End If
                If Me.Range.Rows(1).Hidden = True Then
                    Return False
                End If
            Catch ex As NullReferenceException
                Return False
            End Try
            Return Me.pAutoFit
        End Get
    End Property

    ''' <summary>
    ''' Same three entries that CreateStandardContextMenu sets to always visible.
    ''' </summary>
    Public Overrides ReadOnly Property PossibleContextMenuEntries() As BExItemContextMenu.BExEntries()
        Get
            Dim entries As New ArrayList
            entries.Add(BExItemContextMenu.BExEntries.Back)
            entries.Add(BExItemContextMenu.BExEntries.BackToStart)
            entries.Add(BExItemContextMenu.BExEntries.QueryProperties)
            Return DirectCast(entries.ToArray(GetType(BExItemContextMenu.BExEntries)), BExItemContextMenu.BExEntries())
        End Get
    End Property

#Region " Properties "
    Protected Overrides ReadOnly Property DesignShapeTemplateName() As String
        Get
            Return BExSharedImageList.FileName(BExSharedImageList.BExImage.TextElement)
        End Get
    End Property

    Protected Overrides ReadOnly Property PropertiesForm() As System.Windows.Forms.Form
        Get
            Return New BExItemTextElementProperties(Me)
        End Get
    End Property

    Protected Friend Property AutoFit() As Boolean
        Get
            Return pAutoFit
        End Get
        Set(ByVal value As Boolean)
            pAutoFit = value
        End Set
    End Property

    Protected Friend Property DisplayAllStaticFilters() As Boolean
        Get
            Return pDisplayAllStaticFilters
        End Get
        Set(ByVal Value As Boolean)
            pDisplayAllStaticFilters = Value
        End Set
    End Property

    Protected Friend Property DisplayCaption() As Boolean
        Get
            Return pDisplayCaption
        End Get
        Set(ByVal Value As Boolean)
            pDisplayCaption = Value
        End Set
    End Property

    ''' <summary>
    ''' Shadows hides the base member of the same name. Inside this class the flag chooses the
    ''' styles applied in CreateTextItem and is passed as the formats argument to ClearAddress.
    ''' </summary>
    Protected Friend Shadows Property DisplayFormats() As Boolean
        Get
            Return pDisplayFormats
        End Get
        Set(ByVal Value As Boolean)
            pDisplayFormats = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out the live dictionary, so changes made through it affect what is rendered
    ''' and saved; the setter replaces the dictionary outright.
    ''' </summary>
    Protected Friend Property DisplayTextElements() As System.Collections.IDictionary
        Get
            Return pDisplayTextElements
        End Get
        Set(ByVal Value As System.Collections.IDictionary)
            pDisplayTextElements = Value
        End Set
    End Property

    Protected Friend ReadOnly Property ConstantTextElements() As System.Collections.ICollection
        Get
            Return pConstantTextElements
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Fills the constant catalogue in a fixed order. Every entry gets the General symbol type and
    ''' the Unknown value type, with its caption taken from BExAddInTexts.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cAuthor, BExAddInTexts.Author, BExTextElement.BExValueType.Unknown))
        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cLastChangedBy, BExAddInTexts.LastChangedBy, BExTextElement.BExValueType.Unknown))
        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cInfoProvider, BExAddInTexts.InfoProvider, BExTextElement.BExValueType.Unknown))
        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cQueryTechName, BExAddInTexts.QueryTechName, BExTextElement.BExValueType.Unknown))
        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cQueryDescription, BExAddInTexts.QueryDescription, BExTextElement.BExValueType.Unknown))
        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cKeyDate, BExAddInTexts.KeyDate, BExTextElement.BExValueType.Unknown))
        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cChangedAt, BExAddInTexts.ChangedAt, BExTextElement.BExValueType.Unknown))
        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cCurrentUser, BExAddInTexts.CurrentUser, BExTextElement.BExValueType.Unknown))
        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cLastRefreshed, BExAddInTexts.LastRefreshed, BExTextElement.BExValueType.Unknown))
        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cStatusOfData, BExAddInTexts.StatusOfData, BExTextElement.BExValueType.Unknown))
        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cRelevanceOfDataDate, BExAddInTexts.RelevanceOfDataDate, BExTextElement.BExValueType.Unknown))
        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cRelevanceOfDataHour, BExAddInTexts.RelevanceOfDataHour, BExTextElement.BExValueType.Unknown))
        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cQueryViewTechName, BExAddInTexts.QueryViewTechName, BExTextElement.BExValueType.Unknown))
        pConstantTextElements.Add(New TextElement(BExTextElement.BExSymbolType.General, cQueryViewDescription, BExAddInTexts.QueryViewDescription, BExTextElement.BExValueType.Unknown))
    End Sub

    Protected Overrides Sub CreateStandardContextMenu()
        Me(BExItemContextMenu.BExEntries.Back) = BExItemContextMenu.BExVisibility.Always
        Me(BExItemContextMenu.BExEntries.BackToStart) = BExItemContextMenu.BExVisibility.Always
        Me(BExItemContextMenu.BExEntries.QueryProperties) = BExItemContextMenu.BExVisibility.Always
    End Sub

    ''' <summary>
    ''' Builds the saved property list: base attributes first, then each flag as "X" or an empty
    ''' string. It then adds one DISPLAY_TEXT_ELEMENTS entry per selected element, holding that
    ''' element's XML, with Index counting 0, 1, 2 in dictionary enumeration order. For example, two
    ''' selected elements produce entries with Index 0 and Index 1. SetAttributes reads these same
    ''' names back.
    ''' </summary>
    Protected Overrides Function GetAttributes() As BExDeSer_ItemProp()
        Dim mList As New ArrayList
        Try
            ' An ArgumentNullException from the base list is swallowed, so the item's own
            ' properties are still written.
            mList.AddRange(MyBase.GetAttributes)
        Catch ex As ArgumentNullException
        End Try

        Dim iProp As New BExDeSer_ItemProp
        iProp.Index = 0
        iProp.Name = "DISPLAY_STATIC_FILTERS"
        iProp.Value = CType(IIf(pDisplayAllStaticFilters, "X", ""), String)
        mList.Add(iProp)

        iProp.Index = 0
        iProp.Name = "DISPLAY_FORMATS"
        iProp.Value = CType(IIf(pDisplayFormats, "X", ""), String)
        mList.Add(iProp)

        ' One-time conversion of old-format settings into the dictionary. When a result with
        ' elements exists, each element DisplayTextElement approves is added with its display
        ' string, and pOldVersion is then cleared so later saves rely on the dictionary alone.
        ' Without a result, only the constant catalogue is checked against the old parameters, and
        ' pOldVersion stays set for a later save.
        If pOldVersion Then
            If (Me.DataProvider IsNot Nothing) AndAlso (Me.DataProvider.Result IsNot Nothing) AndAlso _
              (Me.DataProvider.Result.TextElements.Count > 0) Then

                For Each iTextElement As BExTextElement In DataProvider.Result.TextElements
                    If DisplayTextElement(iTextElement) Then
                        If pDisplayTextElements.Contains(iTextElement.ID) Then _
                            pDisplayTextElements.Remove(iTextElement.ID)
                        pDisplayTextElements.Add(iTextElement.ID, New TextElement(BExTextElement.BExSymbolType.General, iTextElement.ID, iTextElement.DisplayString, BExTextElement.BExValueType.Unknown))
                    End If
                Next
                pOldVersion = False
            Else
                For Each mTextElement As TextElement In pConstantTextElements
                    ' In the old format an element counts as selected when the parameter keyed by
                    ' its ID holds "X" at index 0.
                    If CType(IIf(pDisplayTextElementsOLD.Item(mTextElement.ID, 0) = "X", True, False), Boolean) Then
                        If pDisplayTextElements.Contains(mTextElement.ID) Then _
                            pDisplayTextElements.Remove(mTextElement.ID)
                        pDisplayTextElements.Add(mTextElement.ID, New TextElement(BExTextElement.BExSymbolType.General, mTextElement.ID, mTextElement.Text, BExTextElement.BExValueType.Unknown))
                    End If
                Next
            End If
        End If

        ' tmpIndex starts at the Integer default of zero and increases by one for each entry
        ' written.
        Dim tmpIndex As Integer
        Dim tmp As TextElement
        For Each tmp In pDisplayTextElements.Values
            iProp.Index = tmpIndex
            iProp.Name = "DISPLAY_TEXT_ELEMENTS"
            iProp.Value = tmp.Serialize
            mList.Add(iProp)
            tmpIndex += 1
        Next

        iProp.Index = 0
        iProp.Name = "AUTOFIT"
        iProp.Value = CType(IIf(pAutoFit, "X", ""), String)
        mList.Add(iProp)

        iProp.Index = 0
        iProp.Name = "DISPLAY_CAPTION"
        iProp.Value = CType(IIf(pDisplayCaption, "X", ""), String)
        mList.Add(iProp)

        Return DirectCast(mList.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
    End Function

    ''' <summary>
    ''' A DeleteMe raised while clearing the text is ignored, so the base deletion still runs.
    ''' </summary>
    Protected Overrides Sub OnDelete()
        Try
            DeleteText()
        Catch ex As BExItem.DeleteMe
        End Try

        MyBase.OnDelete()
    End Sub

    ''' <summary>
    ''' Resets the display settings, cached content and written address to their initial values
    ''' before the base cleanup runs.
    ''' </summary>
    Protected Overrides Sub OnDispose()
        pAutoFit = False
        pDisplayAllStaticFilters = False
        pDisplayCaption = False
        pDisplayFormats = False
        pDisplayTextElements = New Hashtable
        pContent = Nothing
        pNewResult = False
        pTextAddress = ""
        MyBase.OnDispose()
    End Sub

    Protected Overrides Sub OnF4ValueHelp(ByVal iRange As Object, ByRef cHandled As Boolean)
        MyBase.OnF4ValueHelp(iRange, cHandled)
    End Sub

    ''' <summary>
    ''' Icon clicks are acted on only when this item's worksheet is the active sheet.
    ''' </summary>
    Protected Overrides Sub OnIconClickThreaded(ByVal iShape As BExShape)
        If Me.Application.Workbook.Activesheet.Name <> WorksheetName Then
            Exit Sub
        End If

        MyBase.OnIconClickThreaded(iShape)
    End Sub

    Protected Overrides Sub OnIsInRange(ByRef cIsInRange As Boolean)
        MyBase.OnIsInRange(cIsInRange)
    End Sub

    Protected Overrides Sub OnNewLines(ByRef cOK As Boolean, ByVal iParameter As BExParameter)
        MyBase.OnNewLines(cOK, iParameter)
    End Sub

    ''' <summary>
    ''' Marks the result as new, then lets GetTextValues clear that mark unless the provider is
    ''' present and offline.
    ''' </summary>
    Protected Overrides Sub OnNewResultSet()
        pNewResult = True
        GetTextValues()
    End Sub

    Protected Overrides Sub OnRender(Optional ByVal iForceRendering As Boolean = False)
        RenderText()
    End Sub

    ''' <summary>
    ''' Cells are cleared only when there is no provider or the provider is online. When offline,
    ''' the content stays so CreateText can refill it from pContent. COM errors from Excel are
    ''' traced rather than raised.
    ''' </summary>
    Protected Overrides Sub OnRenderClearOldRange()
        Try
            If DataProvider Is Nothing OrElse Me.DataProvider.Online Then
                DeleteText()
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            BExExcelTraceListener.WriteExceptionToTrace(ex)
        End Try
    End Sub

    Protected Overrides Sub OnRendered(ByVal iItem As BExItem)
        MyBase.OnRendered(iItem)
    End Sub

    ''' <summary>
    ''' Design mode shows no text: the written cells are cleared, except when the sheet's drawing
    ''' objects are protected.
    ''' </summary>
    Protected Overrides Sub OnSwitchToDesignMode()
        If DrawingObjectsProtected Then
            Exit Sub
        End If

        SetTextVisible(False)
    End Sub

    Protected Overrides Sub OnSwitchToRuntimeMode()
        If DrawingObjectsProtected Then
            Exit Sub
        End If

        SetTextVisible(True)
    End Sub

    ''' <summary>
    ''' Any non-empty value turns on the static-filter and format flags, while AUTOFIT and
    ''' DISPLAY_CAPTION need exactly "X". pTextAddress starts as the item's range address, so a
    ''' later clear covers the saved range.
    ''' </summary>
    Protected Overrides Sub SetAttributes(ByVal iParameter As BExParameter)
        MyBase.SetAttributes(iParameter)

        pTextAddress = RangeAddress
        pDisplayAllStaticFilters = CType(IIf(iParameter.Item("DISPLAY_STATIC_FILTERS", 0) = "", False, True), Boolean)
        pDisplayFormats = CType(IIf(iParameter.Item("DISPLAY_FORMATS", 0) = "", False, True), Boolean)

        ' Cleared first so a reload keeps no entries from earlier settings; if the stored list
        ' repeats an ID, the later entry wins.
        pDisplayTextElements.Clear()

        ' Entries are read by position from 0 to Count - 1, matching the Index numbering that
        ' GetAttributes writes.
        Dim mListTextElements As IDictionary = iParameter.ItemList("DISPLAY_TEXT_ELEMENTS")
        For i As Integer = 0 To mListTextElements.Count - 1
            Dim mTextElement As TextElement = TextElement.Deserialize(CType(mListTextElements.Item(i), String))
            If pDisplayTextElements.Contains(mTextElement.ID) Then _
                pDisplayTextElements.Remove(mTextElement.ID)
            pDisplayTextElements.Add(mTextElement.ID, mTextElement)
        Next

        ' An empty element list marks the settings as old format and keeps the full parameter set
        ' for lookups by element ID.
        If Not (pDisplayTextElements.Count > 0) Then
            pOldVersion = True
            pDisplayTextElementsOLD = iParameter
        Else
            pOldVersion = False
        End If

        pAutoFit = CType(IIf(iParameter.Item("AUTOFIT", 0) = "X", True, False), Boolean)
        pDisplayCaption = CType(IIf(iParameter.Item("DISPLAY_CAPTION", 0) = "X", True, False), Boolean)

        ' The snapshot is taken only once; when the range holds no value, the content is named
        ' after the item.
        Dim mContentName As String = Nothing
        If pContent Is Nothing Then
            If Me.Range.Value Is Nothing Then
                mContentName = Me.Name
            End If
            pContent = New BExRange(Me.Range, oShapeList, mContentName)
        End If
    End Sub

    Protected Overrides Sub SetDataProvider(ByVal iDataProvider As String)
        MyBase.SetDataProvider(iDataProvider)
    End Sub

    Protected Overrides Sub SetDefaultProperties()
        MyBase.SetDefaultProperties()
    End Sub

#Region " Methods "
    ''' <summary>
    ''' With no provider or an offline one, the cells are refilled from the pContent snapshot and a
    ''' fresh snapshot is taken. With an online provider whose result has elements, rows are written
    ''' from row 1 down, one per approved element. Each row has a caption column first when captions
    ''' are on. The range is then resized and its address and snapshot recorded. With an online
    ''' provider but no elements, nothing is written and pTextAddress keeps its earlier value.
    ''' </summary>
    Private Sub CreateText(Optional ByVal iRange As Object = Nothing)
        'check whether data provider is online
        If (Me.DataProvider Is Nothing) OrElse (Me.DataProvider.Online = False) Then

            BExRange.FillRange(Me, Me.RangeAddress, pContent, Me.DisplayFormats)

            'address of old content
            pTextAddress = Me.RangeAddress
            pContent = New BExRange(Me.Range, oShapeList, Nothing)

        Else
            Dim mRange As Object = Nothing
            If iRange Is Nothing Then
                mRange = Me.Range
            Else
                mRange = iRange
            End If

            If (DataProvider IsNot Nothing) AndAlso (DataProvider.Result IsNot Nothing) AndAlso _
              (DataProvider.Result.TextElements.Count > 0) Then

                GetTextValues()


                ' Example: with captions on and three approved elements, mRowCount ends at 3 and
                ' mColumnCount at 2, so the range becomes 3 rows by 2 columns. With nothing
                ' approved it still becomes 1 row.
                Dim mRowCount As Integer = 0
                Dim mColumnCount As Integer = 1
                If pDisplayCaption Then
                    mColumnCount = mColumnCount + 1
                End If
                ' Computed once for the whole result and passed to every DisplayTextElement call,
                ' where it decides whether elements of the Variables type may be shown.
                Dim mOnlyText As Boolean = IsTextElementsContainOnlyText(DataProvider.Result.TextElements)
                For Each mTextElement As BExTextElement In DataProvider.Result.TextElements
                    If pDisplayTextElements.Contains(cQueryViewTechName) And mTextElement.ID = cQueryTechName And DataProvider.View <> "" Then
                        mRowCount += 1
                        CreateTextItem(mRange, mRowCount, DataProvider.View, BExAddInTexts.QueryViewTechName)
                    End If
                    If pDisplayTextElements.Contains(cQueryViewDescription) And mTextElement.ID = cQueryDescription And DataProvider.ViewText <> "" Then
                        mRowCount += 1
                        CreateTextItem(mRange, mRowCount, DataProvider.ViewText, BExAddInTexts.QueryViewDescription)
                    End If
                    If DisplayTextElement(mTextElement, mOnlyText) Then
                        mRowCount += 1
                        CreateTextItem(mRange, mRowCount, mTextElement.Value, mTextElement.Caption)
                    End If
                Next
                If mRowCount <= 0 Then
                    mRowCount = 1
                End If
                If mColumnCount <= 0 Then
                    mColumnCount = 1
                End If
                AdjustRange(mRange, mRowCount, mColumnCount)
                pTextAddress = CType(mRange.Address, String)
                pContent = New BExRange(mRange, oShapeList, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one row: the caption in column 1 and the value in column 2 when captions are on,
    ''' otherwise the value in column 1. Styles are assigned only when formats are enabled.
    ''' </summary>
    Private Sub CreateTextItem(ByVal iRange As Object, ByVal iRow As Integer, ByVal iTextElement As String, ByVal iCaption As String)
        Dim mRange As Object = Nothing
        If iRange Is Nothing Then
            mRange = Me.Range
        Else
            mRange = iRange
        End If

        Dim mColumn As Integer = 1
        Dim mCell As Object = Nothing

        If pDisplayCaption Then
            mCell = mRange(iRow, mColumn)
            mCell.Value = iCaption
            If pDisplayFormats Then
                BExConnect.AssignStyle(Me.WorkbookName, Me.WorksheetName, mCell.Address, "SAPBEXchaText")
            End If
            mColumn += 1
        End If

        mCell = mRange(iRow, mColumn)
        ' The leading apostrophe makes Excel keep the value as literal text, so strings that look
        ' like numbers, dates or formulas are not converted.
        mCell.Value = "'" & iTextElement
        If pDisplayFormats Then
            BExConnect.AssignStyle(Me.WorkbookName, Me.WorksheetName, mCell.Address, "SAPBEXfilterItem")
        End If
    End Sub

    ''' <summary>
    ''' Clears the last written address and then the item's current range, so both the old and the
    ''' new extent end up empty. Formats are removed only when format display is on.
    ''' </summary>
    Private Sub DeleteText()
        If Me.pDisplayFormats Then
            ClearAddress(Me.pTextAddress, True, True)
        Else
            ClearAddress(Me.pTextAddress, True, False)
        End If

        pTextAddress = ""

        If Me.pDisplayFormats Then
            ClearAddress(Me.RangeAddress, True, True)
        Else
            ClearAddress(Me.RangeAddress, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Only manages pNewResult. It returns early, leaving the flag set, when there is no new result
    ''' or when a provider exists but is offline; otherwise it clears the flag. The values
    ''' themselves are read from DataProvider.Result in CreateText.
    ''' </summary>
    Private Sub GetTextValues()
        If Not pNewResult Then
            Exit Sub
        End If

        If (DataProvider IsNot Nothing) AndAlso (DataProvider.Online = False) Then
            Exit Sub
        End If

        pNewResult = False
    End Sub

    ''' <summary>
    ''' Nothing is rendered in design mode. An item whose range can no longer be found is removed
    ''' from the application's item list instead of being drawn.
    ''' </summary>
    Private Sub RenderText()
        If Me.Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Design Then
            Exit Sub
        End If

        Dim mRange As Object = Me.Range
        If mRange Is Nothing Then
            Me.Application.Items.Delete(Me.Name)
        Else
            CreateText(mRange)
        End If
    End Sub

    ''' <summary>
    ''' Hiding clears the last written cells, falling back to the current range address if none is
    ''' recorded. Showing refills the range from pContent and then retakes the snapshot and address.
    ''' </summary>
    Private Sub SetTextVisible(Optional ByVal iVisible As Boolean = True)
        Select Case iVisible
            Case False
                If pTextAddress = "" Then
                    pTextAddress = RangeAddress
                End If

                ClearAddress(pTextAddress, True, pDisplayFormats)

            Case True
                BExRange.FillRange(Me, Me.RangeAddress, pContent, Me.DisplayFormats)

                pTextAddress = Me.RangeAddress
                pContent = New BExRange(Me.Range, oShapeList, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Decides whether a result element gets a row, and may rewrite its dictionary entry so later
    ''' saves store the element's real symbol and value type. Checks run in order: the show-all
    ''' static filter rule, then the old-format lookup, then a direct dictionary hit, then the
    ''' pairing rules between VARIABLE_ and VARVALUE_ entries of the same variable.
    ''' </summary>
    Private Function DisplayTextElement(ByVal iTextElement As BExTextElement, Optional ByVal iContainsOnlyText As Boolean = False) As Boolean
        'check whether user wants all static filters displayed
        If pDisplayAllStaticFilters AndAlso iTextElement.SymbolType <> BExTextElement.BExSymbolType.General Then
            ' With show-all on, any non-general element is shown unless its ID starts with
            ' VARVALUE; general elements fall through to the checks below.
            Return Not iTextElement.ID.StartsWith("VARVALUE")
        End If

        If pOldVersion Then
            If pDisplayTextElementsOLD Is Nothing Then
                Return False
            End If

            Return CType(IIf(pDisplayTextElementsOLD.Item(iTextElement.ID, 0) = "X", True, False), Boolean)
        Else
            Dim mTextElement As TextElement = Nothing
            If pDisplayTextElements.Contains(iTextElement.ID) Then
                ' An entry with the Unknown value type, as the constructor and the old-format
                ' conversion create, matches any element with that ID.
                If pDisplayTextElements(iTextElement.ID).ValueType = BExTextElement.BExValueType.Unknown Then
                    If iTextElement.SymbolType = BExTextElement.BExSymbolType.NotDefined Then
                        mTextElement = CType(pDisplayTextElements(iTextElement.ID), TextElement)
                        pDisplayTextElements.Remove(iTextElement.ID)
                        ' For a NotDefined element the entry is replaced by one carrying the
                        ' element's own value type, so later calls use the value-type comparison
                        ' below.
                        pDisplayTextElements.Add(iTextElement.ID, New TextElement(iTextElement.SymbolType, iTextElement.ID, "", iTextElement.ValueType))
                    End If
                    Return True
                Else
                    If pDisplayTextElements(iTextElement.ID).ValueType = iTextElement.ValueType Then
                        Return True
                    End If
                End If
            End If

            ' VARIABLE_x and VARVALUE_x keys refer to the same variable x. Both prefixes have the
            ' same length, so one Substring yields x for either; for example, ID "VARVALUE_ABC"
            ' gives "ABC", which is then looked up as "VARIABLE_ABC".
            If iTextElement.ValueType = BExTextElement.BExValueType.Variable_values And iTextElement.SymbolType = BExTextElement.BExSymbolType.NotDefined Then
                Dim mID As String = iTextElement.ID
                Dim mVariabelID As String = iTextElement.ID.Substring("VARVALUE_".Length)

                ' A value element is hidden when the variable's entry has the Variables type.
                ' Otherwise that entry is swapped for a VARVALUE_ entry of the Variable_values
                ' type and the element is shown.
                If mID.StartsWith("VARVALUE") Then
                    If pDisplayTextElements.Contains("VARIABLE_" & mVariabelID) Then
                        mTextElement = CType(pDisplayTextElements.Item("VARIABLE_" & mVariabelID), TextElement)
                        If mTextElement.ValueType = BExTextElement.BExValueType.Variables Then
                            Return False
                        Else
                            pDisplayTextElements.Remove("VARIABLE_" & mVariabelID)
                            pDisplayTextElements.Add("VARVALUE_" & mVariabelID, New TextElement(BExTextElement.BExSymbolType.NotDefined, "VARVALUE_" & mVariabelID, "", BExTextElement.BExValueType.Variable_values))
                            Return True
                        End If
                    End If
                ElseIf mID.StartsWith("VARIABLE") Then
                    If pDisplayTextElements.Contains("VARVALUE_" & mVariabelID) Then
                        mTextElement = CType(pDisplayTextElements.Item("VARVALUE_" & mVariabelID), TextElement)
                        pDisplayTextElements.Remove("VARVALUE_" & mVariabelID)
                        If pDisplayTextElements.Contains("VARIABLE_" & mVariabelID) Then _
                            pDisplayTextElements.Remove("VARIABLE_" & mVariabelID)
                        pDisplayTextElements.Add("VARIABLE_" & mVariabelID, New TextElement(BExTextElement.BExSymbolType.NotDefined, "VARIABLE_" & mVariabelID, "", BExTextElement.BExValueType.Variable_values))
                        Return True
                    ElseIf pDisplayTextElements.Contains("VARIABLE_" & mVariabelID) Then
                        mTextElement = CType(pDisplayTextElements.Item("VARIABLE_" & mVariabelID), TextElement)
                        pDisplayTextElements.Remove("VARIABLE_" & mVariabelID)
                        pDisplayTextElements.Add("VARIABLE_" & mVariabelID, New TextElement(BExTextElement.BExSymbolType.NotDefined, "VARIABLE_" & mVariabelID, "", BExTextElement.BExValueType.Variable_values))
                        Return True
                    End If
                End If
            End If

            ' Elements of the Variables type are considered only when
            ' IsTextElementsContainOnlyText returned True. An existing VARVALUE_ entry of the
            ' Variable_values type then hides them; otherwise the entry is rewritten under the
            ' VARIABLE_ key with the Variables type.
            If iTextElement.ValueType = BExTextElement.BExValueType.Variables And iTextElement.SymbolType = BExTextElement.BExSymbolType.NotDefined Then
                If iContainsOnlyText Then
                    Dim mVariabelID As String = iTextElement.ID.Substring("VARIABLE_".Length)
                    If pDisplayTextElements.Contains("VARVALUE_" & mVariabelID) Then
                        mTextElement = CType(pDisplayTextElements.Item("VARVALUE_" & mVariabelID), TextElement)
                        If mTextElement.ValueType = BExTextElement.BExValueType.Variable_values Then
                            Return False
                        Else
                            pDisplayTextElements.Remove("VARVALUE_" & mVariabelID)
                            pDisplayTextElements.Add("VARIABLE_" & mVariabelID, New TextElement(BExTextElement.BExSymbolType.NotDefined, "VARIABLE_" & mVariabelID, "", BExTextElement.BExValueType.Variables))
                            Return True
                        End If
                    ElseIf pDisplayTextElements.Contains("VARIABLE_" & mVariabelID) Then
                        mTextElement = CType(pDisplayTextElements.Item("VARIABLE_" & mVariabelID), TextElement)
                        pDisplayTextElements.Remove("VARIABLE_" & mVariabelID)
                        pDisplayTextElements.Add("VARIABLE_" & mVariabelID, New TextElement(BExTextElement.BExSymbolType.NotDefined, "VARIABLE_" & mVariabelID, "", BExTextElement.BExValueType.Variables))
                        Return True
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns False when nothing is selected. The first pass notes the suffix of the most recent
    ''' VARIABLE_ element seen, whenever a selected key matches. The second pass returns False if an
    ''' element for that suffix has the Variable_values type. Example: with "VARIABLE_ABC" selected
    ''' and the result holding VARIABLE_ABC, then VARVALUE_ABC of the Variable_values type, the
    ''' noted name is "ABC" and the result is False.
    ''' </summary>
    Private Function IsTextElementsContainOnlyText(ByVal iTextElements As BExTextElements) As Boolean
        If Not (pDisplayTextElements.Count > 0) Then
            Return False
        End If

        Dim mResult As Boolean = True
        Dim mVariable As String
        Dim mVariableValue As String
        Dim mVarName As String

        For Each mTextElement As BExTextElement In iTextElements
            If mTextElement.ID.StartsWith("VARIABLE_") Then
                mVariable = mTextElement.ID.Substring("VARIABLE_".Length)
            End If
            If mTextElement.ID.StartsWith("VARVALUE_") Then
                mVariableValue = mTextElement.ID.Substring("VARVALUE_".Length)
            End If
            If (pDisplayTextElements.Contains("VARIABLE_" & mVariable) Or pDisplayTextElements.Contains("VARVALUE_" & mVariableValue)) Then
                mVarName = mVariable
            End If
        Next

        For Each mTextElement As BExTextElement In iTextElements
            If (mTextElement.ID.Equals("VARIABLE_" & mVarName) Or mTextElement.ID.Equals("VARVALUE_" & mVarName)) And mTextElement.ValueType = BExTextElement.BExValueType.Variable_values Then
                mResult = False
            End If
        Next

        Return mResult
    End Function
#End Region

    ''' <summary>
    ''' Runs for right-clicks on any sheet. A DeleteMe raised while reading the range removes the
    ''' item; any other error cancels Excel's menu and is traced.
    ''' </summary>
    Private Sub oBExApplication_SheetBeforeRightClick(ByVal iSheetName As String, ByVal iRange As Object, ByRef cCancel As Boolean) Handles oBExApplication.SheetBeforeRightClick
        If oIsDeleting Then
            Exit Sub
        End If

        Dim mRange As Object
        Try
            mRange = Me.Range
        Catch ex As BExItem.DeleteMe
            Me.Application.Items.Delete(Me.Name)
            Exit Sub
        Catch ex As Exception
            cCancel = True
            Trace.WriteLine("BExItemTextElement.Sheet_BeforeRightClick: " & ex.Message)
            Exit Sub
        End Try

        Dim mIsSubSet As Boolean = False
        If Not (iRange Is Nothing) Then
            mIsSubSet = BExExcelItem.IsSubSet(Me.Range, iRange)
        End If

        ' A click inside the item's range shows the runtime or design menu at the cursor and
        ' cancels Excel's own menu. In runtime mode, a missing provider or request means no menu
        ' appears and Excel's menu is left alone.
        If mIsSubSet Then
            ' One-based position of the clicked cell inside the item; for example, an item at C5
            ' clicked at D7 gives column 2 and row 3.
            Dim mColumn As Integer = iRange.Column - Me.Range.Column + 1
            Dim mRow As Integer = iRange.Row - Me.Range.Row + 1
            Dim mX As Integer = Cursor.Position.X
            Dim mY As Integer = Cursor.Position.Y

            Dim mContextMenu As New BExItemTextElementContextMenu(Me)
            If Me.Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Runtime Then
                If (DataProvider Is Nothing) OrElse (DataProvider.Request Is Nothing) Then
                    Exit Sub
                End If
                If iRange IsNot Nothing Then
                    mContextMenu.ShowContextMenu(iRange.Areas, mX, mY)
                End If
            Else
                If iRange IsNot Nothing Then
                    mContextMenu.ShowDesignContextMenu(iRange.Areas, mX, mY)
                End If
            End If
            cCancel = True
        End If
    End Sub

    ''' <summary>
    ''' Record of one selected element. Only the symbol type, ID and value type are serialized, so
    ''' the Text property always comes back empty after Deserialize.
    ''' </summary>
    Public Class TextElement
        Private pType As BExTextElement.BExSymbolType = BExTextElement.BExSymbolType.NotDefined
        Private pID As String = Nothing
        Private pText As String = Nothing
        Private pValueType As BExTextElement.BExValueType = BExTextElement.BExValueType.Unknown

        Public ReadOnly Property Type() As BExTextElement.BExSymbolType
            Get
                Return pType
            End Get
        End Property

        Public ReadOnly Property ID() As String
            Get
                Return pID
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return pText
            End Get
        End Property

        Public ReadOnly Property ValueType() As BExTextElement.BExValueType
            Get
                Return pValueType
            End Get
        End Property

        Public Sub New(ByVal iType As BExTextElement.BExSymbolType, ByVal iID As String, ByVal iText As String, ByVal iValueType As BExTextElement.BExValueType)
            MyBase.New()

            pType = iType
            pID = iID
            pText = iText
            pValueType = iValueType
        End Sub

        ''' <summary>
        ''' Serializes the three fields through XmlSerializer into a string. On failure it traces
        ''' the message and returns whatever the writer holds at that point.
        ''' </summary>
        Public Function Serialize() As String
            Dim Iext As New SerializeTextElement
            Iext.ID = pID
            Iext.Type = pType
            Iext.ValueType = pValueType

            Dim Isw As New System.IO.StringWriter
            Try
                Dim Ixmls As New XmlSerializer(Iext.GetType)
                Ixmls.Serialize(Isw, Iext)
            Catch ex As Exception
                Trace.WriteLine("Serialization failed: " & ex.Message)
            End Try

            Return Isw.GetStringBuilder.ToString
        End Function

        ''' <summary>
        ''' An exception from XmlSerializer.Deserialize on malformed input is not caught here and
        ''' propagates to SetAttributes.
        ''' </summary>
        Public Shared Function Deserialize(ByVal iTextElement As String) As TextElement
            Dim Itmp As New SerializeTextElement
            Dim Isw As New System.IO.StringReader(iTextElement)
            Dim Ixmls As New XmlSerializer(Itmp.GetType)
            Itmp = CType(Ixmls.Deserialize(Isw), SerializeTextElement)
            Return New TextElement(Itmp.Type, Itmp.ID, "", Itmp.ValueType)
        End Function

        ''' <summary>
        ''' Public fields so XmlSerializer can write them. The XML element names follow the field
        ''' names, so renaming a field stops saved settings from reading back.
        ''' </summary>
        Public Structure SerializeTextElement
            Public Type As BExTextElement.BExSymbolType
            Public ID As String
            Public ValueType As BExTextElement.BExValueType
        End Structure
    End Class
End Class
