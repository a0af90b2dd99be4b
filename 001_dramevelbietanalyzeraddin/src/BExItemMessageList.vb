' Shows the application's messages as a list of cells with status icons on an Excel worksheet, and
' lets the user choose which message types appear. On render it walks Application.Messages and
' always keeps errors and terminations; warnings, information and success messages are kept only
' when their display flags are set. Each kept message that falls inside the clip area's visible
' rows is written to a cell with an icon shape and, when long text exists, a hyperlink to a temp
' HTML file. The flags are saved and restored as "X" or empty attributes, and are switched through
' a right-click menu that offers only the entries that would change a flag. A DataChanged event
' from the shared message collection clears the old output and renders again.
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.common
Imports dramevel.bi.et.analyzer.api
Imports BExAnalyzer = dramevel.bi.et.analyzer.api


''' <summary>
''' Worksheet item for the message list. SetAttributes must run before messages change, because it
''' assigns pMessages (which hooks the DataChanged re-render) and seeds pMessageAddress.
''' </summary>
<CLSCompliant(False)> Public Class BExItemMessageList
    Inherits BExExcelItem


#Region "Members"
    Private Const cIconInfoShapeType As String = "Info"
    Private Const cIconAbbruchShapeType As String = "Abbruch"
    Private Const cIconWarningShapeType As String = "Warnung"
    Private Const cIconErrorShapeType As String = "Error"
    Private Const cIconStatusShapeType As String = "Status"
    ''' <summary>
    ''' When set, CreateMessage hands the final message range address to oAutofitRangeAddress after
    ''' each render.
    ''' </summary>
    Private pAutoFit As Boolean
    ''' <summary>
    ''' These flags are also exposed through the Friend properties below and SetDisplayDetail; they
    ''' filter only warnings, information and success messages, never errors or terminations.
    ''' </summary>
    Public pDisplayWarning As Boolean
    Public pDisplayInformation As Boolean
    Public pDisplaySuccess As Boolean

    ''' <summary>
    ''' Keyed by a MessageDetail (workbook, sheet, cell address) with the shown message as value;
    ''' emptied at the start of every CreateMessage pass.
    ''' </summary>
    Private pMessageDetail As System.Collections.IDictionary = New Hashtable
    ''' <summary>
    ''' Address of the range last written; DeleteMessage and hiding clear it, and it is set to the
    ''' empty string once cleared.
    ''' </summary>
    Private pMessageAddress As String = Nothing
    ''' <summary>
    ''' Set by OnNewResultSet; GetMessageValues resets it unless the data provider exists and is
    ''' offline.
    ''' </summary>
    Private pNewResult As Boolean = False
    Private pContent As BExRange = Nothing
    Private pMessageListClipArea As BExMessageListClipArea
#End Region


#Region "Properties"
    ''' <summary>
    ''' Because it is WithEvents, assigning it in SetAttributes is what connects
    ''' pMessages_DataChanged.
    ''' </summary>
    Private WithEvents pMessages As BExMessages

    Public Overrides ReadOnly Property AutoFitEnabled() As Boolean
        Get
            Return pAutoFit
        End Get
    End Property

    ''' <summary>
    ''' All six show and hide entries are offered; BExItemMessageListContextMenu.BuildMenu decides
    ''' which three are actually added.
    ''' </summary>
    Public Overrides ReadOnly Property PossibleContextMenuEntries() As BExItemContextMenu.BExEntries()
        Get
            Dim lList As ArrayList = New ArrayList
            lList.Add(BExItemContextMenu.BExEntries.DisplaySuccess)
            lList.Add(BExItemContextMenu.BExEntries.DisplayInformation)
            lList.Add(BExItemContextMenu.BExEntries.DisplayWarnings)

            lList.Add(BExItemContextMenu.BExEntries.DoNotDisplaySuccess)
            lList.Add(BExItemContextMenu.BExEntries.DoNotDisplayInformation)
            lList.Add(BExItemContextMenu.BExEntries.DoNotDisplayWarnings)

            Return CType(lList.ToArray(GetType(BExItemContextMenu.BExEntries)), BExItemContextMenu.BExEntries())
        End Get
    End Property

    Protected Overrides ReadOnly Property DesignShapeTemplateName() As String
        Get
            Return BExSharedImageList.FileName(BExSharedImageList.BExImage.AddinMessageList)
        End Get
    End Property

    Protected Overrides ReadOnly Property PropertiesForm() As System.Windows.Forms.Form
        Get
            Return New BExItemMessageListProperties(Me)
        End Get
    End Property
#End Region

#Region "Internal Properties"

    Friend Property AutoFit() As Boolean
        Get
            Return pAutoFit
        End Get
        Set(ByVal iValue As Boolean)
            pAutoFit = iValue
        End Set
    End Property

    Friend Property DisplayInformation() As Boolean
        Get
            Return pDisplayInformation
        End Get
        Set(ByVal iValue As Boolean)
            pDisplayInformation = iValue
        End Set
    End Property

    Friend Property DisplaySuccess() As Boolean
        Get
            Return pDisplaySuccess
        End Get
        Set(ByVal iValue As Boolean)
            pDisplaySuccess = iValue
        End Set
    End Property

    Friend Property DisplayWarning() As Boolean
        Get
            Return pDisplayWarning
        End Get
        Set(ByVal iValue As Boolean)
            pDisplayWarning = iValue
        End Set
    End Property

#End Region

#Region "Methods"
    Public Sub New()
        MyBase.New()
        pMessageListClipArea = New BExMessageListClipArea(Me)
    End Sub

    ''' <summary>
    ''' Maps a message type to its flag; error, termination, cancelled or any other type leaves
    ''' every flag unchanged.
    ''' </summary>
    Friend Sub SetDisplayDetail(ByVal iMessageType As BExAnalyzer.BExMessage.MessageType, ByVal iDisplay As Boolean)
        Select Case iMessageType
            Case BExAnalyzer.BExMessage.MessageType.CorrectlyCompleted
                pDisplaySuccess = iDisplay
            Case BExAnalyzer.BExMessage.MessageType.Information
                pDisplayInformation = iDisplay
            Case BExAnalyzer.BExMessage.MessageType.Warning
                pDisplayWarning = iDisplay
        End Select
    End Sub

    ''' <summary>
    ''' Every entry is made always visible, so the choice of entries rests entirely on BuildMenu's
    ''' flag checks.
    ''' </summary>
    Protected Overrides Sub CreateStandardContextMenu()

        Me(BExItemContextMenu.BExEntries.DisplayWarnings) = BExItemContextMenu.BExVisibility.Always
        Me(BExItemContextMenu.BExEntries.DisplaySuccess) = BExItemContextMenu.BExVisibility.Always
        Me(BExItemContextMenu.BExEntries.DisplayInformation) = BExItemContextMenu.BExVisibility.Always

        Me(BExItemContextMenu.BExEntries.DoNotDisplayWarnings) = BExItemContextMenu.BExVisibility.Always
        Me(BExItemContextMenu.BExEntries.DoNotDisplaySuccess) = BExItemContextMenu.BExVisibility.Always
        Me(BExItemContextMenu.BExEntries.DoNotDisplayInformation) = BExItemContextMenu.BExVisibility.Always

    End Sub

    Friend ReadOnly Property ClipArea() As IBExMessageListClipArea
        Get
            Return pMessageListClipArea
        End Get
    End Property

    '------------------------------------------------------------------------------
    '   Get Attributes for the message control that are saved in 
    '   the notepad file. ( .bx )
    '
    '   Input:      none
    '   Returns:    Array of BExDeSer_ItemProp
    '
    '------------------------------------------------------------------------------
    Protected Overrides Function GetAttributes() As BExAnalyzer.BExDeSer_ItemProp()

        Dim lList As ArrayList = New ArrayList
        Dim lAttr As BExAnalyzer.BExDeSer_ItemProp

        ' AddRange throws ArgumentNullException when the base returns Nothing; catching it lets
        ' the item's own attributes still be written into an empty list.
        Try
            lList.AddRange(MyBase.GetAttributes)
        Catch ex As ArgumentNullException
            ' keep it life
        End Try

        'Write Attributes of BExItemMessageListClipArea
        pMessageListClipArea.GetAttributes(lList)

        ' AutoFit renew messages new
        lAttr.Name = "AUTOFIT"
        ' Flags are stored as "X" for true and an empty string for false; SetAttributes treats
        ' only "X" as true.
        lAttr.Value = CStr(IIf(pAutoFit, "X", ""))
        lList.Add(lAttr)

        lAttr.Name = "DISPLAYWARNINGS"
        lAttr.Value = CStr(IIf(pDisplayWarning, "X", ""))
        lList.Add(lAttr)

        lAttr.Name = "DISPLAYINFORMATION"
        If pDisplayInformation Then
            lAttr.Value = "X"
        Else
            lAttr.Value = ""
        End If
        lList.Add(lAttr)

        lAttr.Name = "DISPLAYSUCCESS"
        If pDisplaySuccess Then
            lAttr.Value = "X"
        Else
            lAttr.Value = ""
        End If
        lList.Add(lAttr)

        Return CType(lList.ToArray(GetType(BExAnalyzer.BExDeSer_ItemProp)), BExAnalyzer.BExDeSer_ItemProp())
    End Function

    ''' <summary>
    ''' A BExItem.DeleteMe raised while clearing is swallowed so that MyBase.OnDelete still runs.
    ''' </summary>
    Protected Overrides Sub OnDelete()
        Try
            DeleteMessage()
        Catch ex As BExItem.DeleteMe
            'doing nothing; keep it alive
        End Try
        MyBase.OnDelete()
    End Sub

    ''' <summary>
    ''' Display flags are left as they are; only render state and the clip area are reset.
    ''' </summary>
    Protected Overrides Sub OnDispose()
        pAutoFit = False
        pContent = Nothing
        pNewResult = False
        pMessageAddress = ""

        pMessageListClipArea.OnDispose()

        MyBase.OnDispose()
    End Sub

    Protected Overrides Sub OnF4ValueHelp(ByVal iRange As Object, ByRef cHandled As Boolean)
        MyBase.OnF4ValueHelp(iRange, cHandled)
    End Sub

    Protected Overrides Sub OnIconClickThreaded(ByVal iShape As BExShape)
        ' Icon clicks are acted on only while the item's own worksheet is the active sheet.
        If Application.Workbook.Activesheet.Name <> Me.WorksheetName Then
            Exit Sub
        End If
        MyBase.OnIconClickThreaded(iShape)
    End Sub

    Protected Overrides Sub OnIsInRange(ByRef cIsInRange As Boolean)
        MyBase.OnIsInRange(cIsInRange)
    End Sub

    Protected Overrides Sub OnNewLines(ByRef cOk As Boolean, ByVal iParameter As BExAnalyzer.BExParameter)
        MyBase.OnNewLines(cOk, iParameter)
    End Sub

    Protected Overrides Sub OnNewResultSet()
        ' The flag is raised first so GetMessageValues can decide whether to clear it.
        pNewResult = True
        GetMessageValues()
    End Sub

    ''' <summary>
    ''' Rendering always goes through RenderMessage, whatever iForceRendering is.
    ''' </summary>
    Protected Overrides Sub OnRender(Optional ByVal iForceRendering As Boolean = False)
        RenderMessage()
    End Sub

    Protected Overrides Sub OnRenderClearOldRange()
        DeleteMessage()
    End Sub

    Protected Overrides Sub OnRendered(ByVal iItem As BExAnalyzer.BExItem)
        MyBase.OnRendered(iItem)
    End Sub

    ''' <summary>
    ''' Render messages are cleared even when drawing objects are protected; only the hiding of
    ''' icons and cells is skipped then.
    ''' </summary>
    Protected Overrides Sub OnSwitchToDesignMode()
        If Application Is Nothing OrElse Application.Messages Is Nothing Then
            Exit Sub
        End If
        Application.Messages.ClearRenderMessages()
        If DrawingObjectsProtected Then
            Exit Sub
        End If
        SetMessageVisible(False)
    End Sub

    Protected Overrides Sub OnSwitchToRuntimeMode()
        If DrawingObjectsProtected Then
            Exit Sub
        End If
        ' Shows the icons again and points pMessageAddress back at the item range.
        SetMessageVisible()
    End Sub

    Protected Overrides Sub SetAttributes(ByVal iParameter As BExAnalyzer.BExParameter)
        ' Search by Read.

        MyBase.SetAttributes(iParameter)
        ' Seeding the address with the item range lets the first clear remove whatever occupies
        ' that area.
        pMessageAddress = Me.RangeAddress
        pMessages = Application.Messages

        pMessageListClipArea.SetAttributes(iParameter)

        ' For example a stored "X" gives True, while any other value gives False.
        pAutoFit = CBool(IIf(iParameter("AUTOFIT", 0) = "X", True, False))

        pDisplayWarning = CBool(IIf(iParameter("DISPLAYWARNINGS", 0) = "X", True, False))

        pDisplayInformation = CBool(IIf(iParameter("DISPLAYINFORMATION", 0) = "X", True, False))

        pDisplaySuccess = CBool(IIf(iParameter("DISPLAYSUCCESS", 0) = "X", True, False))


        Dim lContentName As String = Nothing
        ' The content range is built only once; when the item's cell is empty the item's name is
        ' passed as the content name, otherwise Nothing.
        If pContent Is Nothing Then
            If Me.Range.Value Is Nothing Then
                lContentName = MyBase.Name
            End If
            pContent = New BExRange(Me.Range, oShapeList, lContentName)
        End If

    End Sub

    Protected Overrides Sub SetDataProvider(ByVal iDataProvider As String)
        MyBase.SetDataProvider(iDataProvider)
    End Sub

    Protected Overrides Sub SetDefaultProperties()
        MyBase.SetDefaultProperties()
    End Sub

    ''' <summary>
    ''' Writes the filtered messages into the clip area, then draws or removes the scroll bar,
    ''' records the final range and applies the style; iRange falls back to the item range.
    ''' </summary>
    Private Sub CreateMessage(Optional ByVal iRange As Object = Nothing)

        Dim lRange As Object = Nothing

        If iRange Is Nothing Then
            lRange = Me.Range
        Else
            lRange = iRange
        End If

        GetMessageValues()

        ' Cleared before the loop so keys from an earlier pass cannot collide with this pass's
        ' cells.
        pMessageDetail.Clear()

        ' lRow numbers only the accepted messages, starting at 1, and counts messages outside the
        ' visible rows too, so row positions stay stable under scrolling.
        Dim lRow As Integer = 0
        Dim lColumn As Integer = 1

        Dim lMessage As BExAnalyzer.BExMessage

        For Each lMessage In Application.Messages
            ' Example: with pDisplayWarning False and pDisplayInformation True, an error and an
            ' information message are listed and a warning is skipped; cancelled messages never
            ' pass this test.
            If lMessage.MsgTy = BExAnalyzer.BExMessage.MessageType.ErrorMessage _
            OrElse lMessage.MsgTy = BExAnalyzer.BExMessage.MessageType.Termination _
            OrElse (pDisplayWarning And lMessage.MsgTy = BExAnalyzer.BExMessage.MessageType.Warning) _
            OrElse (pDisplaySuccess And lMessage.MsgTy = BExAnalyzer.BExMessage.MessageType.CorrectlyCompleted) _
            OrElse (pDisplayInformation And lMessage.MsgTy = BExAnalyzer.BExMessage.MessageType.Information) Then
                lRow += 1

                CreateMessageItem(lRange, lRow, lMessage)

            End If
        Next lMessage

        ' The scroll bar is handled after all items are written, since it depends on the clip
        ' area's state.
        If pMessageListClipArea.isScrollBarVisible = True Then
            pMessageListClipArea.RenderScrollBar()
        Else
            pMessageListClipArea.RenderNoScrollBar()
        End If

        If lRow <= 0 Then
            lRow = 1
        End If

        If lColumn <= 0 Then
            lColumn = 1
        End If

        ' The stored address and pContent come from the clip area's ItemRange, not from iRange, so
        ' later clears cover exactly the list area.
        lRange = pMessageListClipArea.ItemRange

        pMessageAddress = lRange.Address
        pContent = New BExRange(lRange, Me.oShapeList, Nothing)

        If pAutoFit Then
            ' AutoFit renew messages new
            oAutofitRangeAddress = pMessageAddress
        End If

        ' The filter-item style is applied to the whole data range only when the clip area has at
        ' least one row and a data range.
        If pMessageListClipArea.NrMessageListRows > 0 AndAlso pMessageListClipArea.DataRange IsNot Nothing Then
            BExConnect.AssignStyle(Me.WorkbookName, Me.WorksheetName, _
            pMessageListClipArea.DataRange.Address, "SAPBEXfilterItem")
        End If

    End Sub

    Private Sub CreateMessageItem(ByVal iRange As Object, ByVal iRow As Integer, ByVal iMessage As BExAnalyzer.BExMessage)

        Dim lRange As Object = Nothing
        Dim lColumn As Integer = 1
        Dim lMessageListClipPart As BExMessageListClipPart

        If iRange Is Nothing Then
            lRange = Me.Range
        Else
            lRange = iRange
        End If

        lMessageListClipPart = pMessageListClipArea.GetClipPart()

        ' Offset that turns a message number into a cell row: with P1.Y = 3 and P2.Y = 7,
        ' lFirstRow is 2, message 3 goes to cell row 1 and message 7 to row 5.
        Dim lFirstRow As Integer = lMessageListClipPart.P1.Y - 1

        ' Messages outside P1.Y to P2.Y are skipped, so only the visible window is written.
        If iRow >= lMessageListClipPart.P1.Y AndAlso iRow <= lMessageListClipPart.P2.Y Then
            Dim lRangeItem As Object = Nothing
            ' A literal backslash-n in the message text becomes an Excel line feed within the
            ' cell.
            Dim lText As String = iMessage.Text.Replace("\n", vbLf)
            Dim lDescriptionTemp As String = Nothing

            ' A long-text hyperlink is attempted only when both Arbgb and TextNR are present.
            If iMessage.Arbgb Is Nothing = False AndAlso iMessage.TextNR Is Nothing = False Then
                lDescriptionTemp = Me.PrepareHTML(iMessage)
            End If

            lRangeItem = lRange.Cells(iRow - lFirstRow, lColumn)
            ' The leading spaces keep the text clear of the icon shape placed over the cell's left
            ' edge below.
            lRangeItem.Value = "   " & lText

            BExConnect.AssignStyle(Application.WorkbookName, Me.WorksheetName, _
                                   lRangeItem.Address, "SAPBEXfilterItem")

            ' PrepareHTML returns an empty path when there is no usable long text or writing
            ' failed, so no hyperlink is added then.
            If lDescriptionTemp <> "" Then
                Worksheet.Hyperlinks.Add(Anchor:=lRangeItem, Address:=lDescriptionTemp, ScreenTip:=iMessage.Text)
            End If

            Dim lIconShapeFile As String = Nothing

            ' Information and success share one icon; cancelled and unknown types use the error
            ' icon.
            Select Case iMessage.MsgTy
                Case BExAnalyzer.BExMessage.MessageType.ErrorMessage
                    lIconShapeFile = BExSharedImageList.FileName(BExSharedImageList.BExImage.StatusError)
                Case BExAnalyzer.BExMessage.MessageType.Termination
                    lIconShapeFile = BExSharedImageList.FileName(BExSharedImageList.BExImage.StatusTermination)
                Case BExAnalyzer.BExMessage.MessageType.Information
                    lIconShapeFile = BExSharedImageList.FileName(BExSharedImageList.BExImage.StatusFine)
                Case BExAnalyzer.BExMessage.MessageType.CorrectlyCompleted
                    lIconShapeFile = BExSharedImageList.FileName(BExSharedImageList.BExImage.StatusFine)
                Case BExAnalyzer.BExMessage.MessageType.Warning
                    lIconShapeFile = BExSharedImageList.FileName(BExSharedImageList.BExImage.StatusWarning)
                Case BExAnalyzer.BExMessage.MessageType.Cancelled
                    lIconShapeFile = BExSharedImageList.FileName(BExSharedImageList.BExImage.StatusError) 'Reserved for a later use
                Case Else
                    lIconShapeFile = BExSharedImageList.FileName(BExSharedImageList.BExImage.StatusError) 'Reserved for a later use
            End Select

            Dim lShape As BExShape = BExShape.CreateShapeFromFile("ERR", Worksheet, lIconShapeFile, Me, "", "", True, BExShape.BExShapePlacement.Move, False, Nothing, Nothing)
            ' Adding the shape to oShapeList is what lets DeleteMessage and SetMessageVisible
            ' reach it later.
            oShapeList.Add(lShape)
            ' The icon sits 2 points in from the cell's top-left corner.
            lShape.Left = CLng(lRangeItem.Left) + 2
            lShape.Top = CLng(lRangeItem.Top) + 2
            lShape.Visible = BExConnect.BExMsoTriState.msoTrue

            'Save some information about the message
            Dim lDetail As MessageDetail
            lDetail.WorkbookName = Me.Application.Workbook.Name
            lDetail.WorksheetName = Me.Worksheet.Name
            lDetail.RangeAddress = lRangeItem.Address
            ' Hashtable.Add throws on a duplicate key; each accepted message gets its own row and
            ' cell address, so keys differ within one pass.
            pMessageDetail.Add(lDetail, iMessage)
        End If

    End Sub

    ''' <summary>
    ''' Clears both the last written range and the item range, detaches click handlers and deletes
    ''' icon shapes, ignoring COM errors from shapes already gone, then removes the clip area's
    ''' shapes.
    ''' </summary>
    Private Sub DeleteMessage()

        ClearAddress(pMessageAddress, True, True)
        pMessageAddress = ""
        ClearAddress(RangeAddress, True, True)

        Dim lShape As BExShape
        For Each lShape In oShapeList
            Try
                RemoveHandler lShape.Clicked, AddressOf OnIconClick
                lShape.Delete(Application)
            Catch ex As Runtime.InteropServices.COMException
                'do nothing, keep it alive
            End Try
        Next lShape
        oShapeList.Clear()

        pMessageListClipArea.DeleteShapes()

    End Sub

    ''' <summary>
    ''' Only manages pNewResult; it reads no message values itself.
    ''' </summary>
    Private Sub GetMessageValues()

        If Not pNewResult Then
            ' Attributes are set, so no new values come
            ' -----------------------------------------
            Exit Sub
        End If

        ' With an offline provider pNewResult stays True, so the next call tries again.
        If Not (MyBase.DataProvider Is Nothing) AndAlso Not MyBase.DataProvider.Online Then
            ' Access is not good
            ' ------------------
            Exit Sub
        End If

        pNewResult = False

    End Sub

    Private Sub RenderMessage()

        ' Design mode shows no messages; the list is only drawn at runtime.
        If Application.Properties.ApplicationMode = BExAnalyzer.BExApplicationProperties.BExApplicationMode.Design Then
            ' No rendering in Design mode
            Exit Sub
        End If

        ' The clip area buffer is recalculated first, since CreateMessageItem and the scroll-bar
        ' calls read its clip part and row count.
        pMessageListClipArea.RecalcBuffer(True)

        Dim lRange As Object = Range

        ' When the item's range can no longer be resolved, the item removes itself from the
        ' application's items.
        If lRange Is Nothing Then
            Application.Items.Delete(MyBase.Name)
            Exit Sub
        End If

        CreateMessage(lRange)

        ' Marks the collection as shown after the list has been written.
        Application.Messages.Displayed = True

    End Sub

    ''' <summary>
    ''' Removes the item's shapes and the clip area's scroll bar without touching cell contents.
    ''' </summary>
    Friend Sub RenderRemoveOldShapes()

        ClearShapes()
        pMessageListClipArea.RenderNoScrollBar()

    End Sub

    ''' <summary>
    ''' Sets every icon's visibility, skipping shapes that raise COM errors; hiding also clears the
    ''' written cells and shrinks the item range back to the clip area's ItemRange.
    ''' </summary>
    Private Sub SetMessageVisible(Optional ByVal iVisible As Boolean = True)
        Dim lShape As BExShape
        For Each lShape In oShapeList
            Try
                lShape.Control.Visible = iVisible
            Catch ex As Runtime.InteropServices.COMException
                'do nothing, keep it alive
            End Try
        Next lShape

        Select Case iVisible
            Case True
                'Show
                pMessageAddress = Me.RangeAddress
            Case False
                'Hide
                Try
                    ClearAddress(pMessageAddress, True, True)
                    ' Any failure while clearing, resizing or unmerging is swallowed so the mode
                    ' switch can continue.
                    Me.RangeAddress = pMessageListClipArea.ItemRange.Address()
                    Me.Range.MergeCells = False

                Catch ex As Exception

                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Writes the long text to a temp HTML file once and returns its path; an existing file is
    ''' reused unchanged. Example: Arbgb "ABC", TextNR "123" and language "EN" give
    ''' Temp\ABC_123_EN.html. The result is empty when no long text differs from the short text or
    ''' writing fails.
    ''' </summary>
    Private Function PrepareHTML(ByVal iMessage As BExAnalyzer.BExMessage) As String
        'Creates an HTML file in temp with hyper text content

        Dim sHTMLPath As String
        sHTMLPath = BExConnect.Temp & "\" & iMessage.Arbgb & "_" & iMessage.TextNR & "_" & CommunicationFactory.SAPConnection.BWLanguage & ".html"

        Try
            If Not File.Exists(sHTMLPath) Then
                Dim sLongText As String = ""
                ' With an empty Arbgb no long text is fetched, so the path ends up empty.
                If iMessage.Arbgb <> "" Then
                    sLongText = BExTextPool.BWMessageLongText(iMessage.Arbgb, iMessage.TextNR, iMessage.Text, _
                    New String() {iMessage.MSGV1, iMessage.MSGV2, iMessage.MSGV3, iMessage.MSGV4})
                End If

                'Excel or Outlook give no ScreenTip, when 2 times dots and slashes are used in a hyperlink content
                'In default case the return message is the original message from the backend
                'That is the reason why the comparison is made HERE
                If sLongText <> "" AndAlso sLongText <> iMessage.Text Then
                    sLongText = sLongText & " "
                    Dim lWriter As IO.StreamWriter
                    ' False overwrites any file at that path, and the text is encoded as UTF-8.
                    lWriter = New System.IO.StreamWriter(sHTMLPath, False, Encoding.UTF8)
                    Try
                        lWriter.Write(sLongText)
                    Finally
                        lWriter.Close()
                    End Try
                Else
                    sHTMLPath = ""
                End If
            End If
        Catch ex As IO.IOException
            ' An empty path means the caller adds no hyperlink.
            Trace.WriteLine(" IO Exception occurred while writing the text to the HTML file")
            sHTMLPath = ""
        Catch ex As Exception
            Trace.WriteLine("Exception occurred while writing the text to the HTML file")
            sHTMLPath = ""
        End Try

        Return sHTMLPath
    End Function

    ''' <summary>
    ''' Grows the array one element per character with ReDim Preserve, storing each character's Asc
    ''' code; an empty string returns Nothing rather than an empty array.
    ''' </summary>
    Private Function StringToBytes(ByVal iString As String) As Byte()
        Dim l As Byte() = Nothing
        Dim i As Integer
        For i = 0 To Len(iString) - 1
            ReDim Preserve l(i)
            l(i) = CByte(Asc(Mid(iString, i + 1, 1)))
        Next

        Return l
    End Function
#End Region

#Region "EventHandler"

    ''' <summary>
    ''' Replaces Excel's right-click menu with the item's own menu when the click falls on the
    ''' item's range.
    ''' </summary>
    Public Sub oBExApplication_SheetBeforeRightClick(ByVal iSheetName As String, ByVal iRange As Object, ByRef eCancel As Boolean) Handles oBExApplication.SheetBeforeRightClick

        ' Ignored while the item is being deleted, since its range may already be gone.
        If oIsDeleting Then
            Exit Sub
        End If

        Dim lCommonRange As Object
        Try
            lCommonRange = Me.Range
        Catch ex As BExItem.DeleteMe
            Application.Items.Delete(MyBase.Name)
            Exit Sub
        End Try

        Dim lIsInSelection As Boolean = False
        If iRange Is Nothing = False Then
            ' IsSubSet decides whether the clicked range counts as hitting the item.
            lIsInSelection = IsSubSet(Me.Range, iRange)
        End If

        If lIsInSelection Then

            ' The standard menu is suppressed whenever the right-click hits the item.
            eCancel = True

            Dim lCursorX As Integer = Windows.Forms.Cursor.Position.X
            Dim lCursorY As Integer = Windows.Forms.Cursor.Position.Y

            Dim lContextMenu As New BExItemMessageListContextMenu(Me)

            ' Design mode shows the design menu, runtime the normal menu; both need the clicked
            ' range's Areas.
            If Me.Application.Properties.ApplicationMode = BExAnalyzer.BExApplicationProperties.BExApplicationMode.Design Then
                If iRange Is Nothing = False Then
                    lContextMenu.ShowDesignContextMenu(iRange.Areas, lCursorX, lCursorY)
                End If
            ElseIf iRange IsNot Nothing Then
                lContextMenu.ShowContextMenu(iRange.Areas, lCursorX, lCursorY)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Any change in the shared messages clears the old output and renders the list again.
    ''' </summary>
    Private Sub pMessages_DataChanged() Handles pMessages.DataChanged
        OnRenderClearOldRange()
        OnRender(True)
    End Sub

#Region "Structures"
    ''' <summary>
    ''' Structure to store some information about the message
    ''' </summary>
    ''' <remarks></remarks>
    Friend Structure MessageDetail
        Friend WorkbookName As String
        Friend WorksheetName As String
        Friend RangeAddress As String
    End Structure
#End Region
#End Region
End Class


''' <summary>
''' Context menu for the message list whose entries depend on the item's current display flags.
''' </summary>
<CLSCompliant(False)> Public Class BExItemMessageListContextMenu
    Inherits BExItemContextMenu

    Public Shadows ReadOnly Property Item() As BExItemMessageList
        Get
            Return DirectCast(MyBase.Item, BExItemMessageList)
        End Get
    End Property

    ''' <summary>
    ''' Each flag adds exactly one entry: the show entry when it is off and the hide entry when it
    ''' is on, so three entries are always added.
    ''' </summary>
    Protected Overloads Overrides Function BuildMenu(ByVal iAreas As Object) As Boolean

        If Item.DisplaySuccess = False Then
            AddMenuItemDisplaySuccess(0)
        End If

        If Item.DisplayInformation = False Then
            AddMenuItemDisplayInformation(0)
        End If

        If Item.DisplayWarning = False Then
            AddMenuItemDisplayWarnings(0)
        End If

        If Item.DisplaySuccess Then
            AddMenuItemDoNotDisplaySuccess(0)
        End If

        If Item.DisplayInformation Then
            AddMenuItemDoNotDisplayInformation(0)
        End If

        If Item.DisplayWarning Then
            AddMenuItemDoNotDisplayWarnings(0)
        End If
    End Function

    ''' <summary>
    ''' The menu is created against the add-in's window handle from BExConnect.HWND.
    ''' </summary>
    Friend Sub New(ByVal iItem As BExExcelItem)
        MyBase.New(iItem, BExConnect.HWND)
    End Sub

End Class
