' Builds and shows the right-click menu for an Excel item of a BEx analysis workbook. Builder
' methods append BExMenuItem definitions to the flat list pMenuDefList. Each definition carries an
' executer and a level number that marks which submenu it belongs to. AddMenuItemCaption opens a
' new level, and AddSeparator inserts dividers only after a real entry. ShowContextMenu,
' ShowDynRRIContextMenu and ShowDesignContextMenu clear the list and fill it, then GetCmd nests
' the entries, shows them through the Win32 TrackPopupMenu call and maps the returned id back to
' an executer via pMenuDic. The chosen executer runs through BExThreads, wrapped in
' ProcessExecuteAndRenderExecuter unless it is flagged for the user interaction thread.
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports System.Drawing
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

#Region "Class BexItemContextMenu"
<CLSCompliant(False)>
Partial Public Class BExItemContextMenu
    Inherits ContextMenu

    'Constants
    Private Const TPM_RETURNCMD As Short = &H100S
    ''' <summary>
    ''' Flags for TrackPopupMenu, which GetCmd ORs together. TPM_RETURNCMD makes the call return the
    ''' identifier of the chosen entry instead of posting a command message. TPM_NONOTIFY suppresses
    ''' notification messages while the menu is open.
    ''' </summary>
    Private Const TPM_NONOTIFY As Short = &H80S
    ''' <summary>
    ''' AppendMenu flags used by CreateNativeMenu. With MF_POPUP the id argument carries the handle
    ''' of a child popup menu. With MF_STRING it is the command id that TrackPopupMenu later
    ''' returns.
    ''' </summary>
    Private Const MF_STRING As Short = &H0S
    Private Const MF_POPUP As Short = &H10S
    Private Const cCustom As String = "CUSTOM:"
    Private Const cMenuBack As String = "BACK"
    Private Const cMenuProperties As String = "PROPERTIES"
    Private Const cMenuDrillDown As String = "DRILLDOWN"
    Private Const cMenuDrillAcross As String = "DRILLACROSS"
    Private Const cMenuDrillRemoveDrillDown As String = "REMOVEDRILLDOWN"
    Private Const cMenuSelectFilterValue As String = "SELECTFILTERVALUE"
    ''' <summary>
    ''' Shared by all instances and kept across menu openings. AddMenuItemCreateCondition reads it
    ''' as the value for the four threshold-based condition operators, and GetThreshold overwrites
    ''' it with whatever the user enters.
    ''' </summary>
    Private Shared psThreshold As Double = 10 'Variance %

    ' Member variables
    Private pEntryExist As Boolean
    ''' <summary>
    ''' The Excel item the menu is built for. The constructor sets it, and the builders read it
    ''' through the Item property.
    ''' </summary>
    Private pItem As BExExcelItem
    ''' <summary>
    ''' Ordered, flat list of visible entry definitions. AddMenuItem appends to it, and CreateMenu
    ''' later turns it into nested menus using each entry's Level.
    ''' </summary>
    Private pMenuDefList As ArrayList
    ''' <summary>
    ''' Maps each BExMenuId to its entry. CreateMenu fills it, and GetCmd reads it to translate the
    ''' id returned by TrackPopupMenu into a command.
    ''' </summary>
    Private pMenuDic As New Hashtable
    ''' <summary>
    ''' Counter of submenu levels. AddMenuItemCaption increments it for each non-separator caption,
    ''' and submenu entries added afterwards take its current value as their Level. Nothing here
    ''' resets it, so each caption yields a level number not used before.
    ''' </summary>
    Private pSubMenuHandle As Integer

#Region "Properties"
    Public ReadOnly Property Item As BExExcelItem
        Get
            Return pItem
        End Get
    End Property

#End Region

#Region "Basic functions"
    ''' <summary>
    ''' Maps an entry to its localized label from BExAddInTexts. The two keep-filter labels get a
    ''' leading ampersand, which in a Windows menu marks the next character as the keyboard access
    ''' key. The drill-down and exchange labels are requested with an empty dimension name. Entries
    ''' without a case, such as Separator or Jump, return the literal NoTextAvailable.
    ''' </summary>
    Public Shared ReadOnly Property Text(ByVal iEntry As BExEntries) As String

        Get
            Select Case iEntry
                Case BExEntries.Back : Return BExAddInTexts.Back
                Case BExEntries.BackToStart : Return BExAddInTexts.BackToStart
                Case BExEntries.ChangeException : Return BExAddInTexts.ChangeExceptionState
                Case BExEntries.CheckValue : Return BExAddInTexts.TransferValues
                Case BExEntries.CurrencyConversion : Return BExAddInTexts.CurrencyConversion


                Case BExEntries.DisplaySuccess : Return BExAddInTexts.DisplaySuccessMessages
                Case BExEntries.CreateException : Return BExAddInTexts.CreateException
                Case BExEntries.DisplayInformation : Return BExAddInTexts.DisplayInformation
                Case BExEntries.DisplayWarnings : Return BExAddInTexts.DisplayWarnings
                Case BExEntries.DoNotDisplaySuccess : Return BExAddInTexts.DoNotDisplaySuccessMessages
                Case BExEntries.DoNotDisplayInformation : Return BExAddInTexts.DoNotDisplayInformation
                Case BExEntries.DoNotDisplayWarnings : Return BExAddInTexts.DoNotDisplayWarnings

                Case BExEntries.DrillAcross : Return BExAddInTexts.DrillAcross
                Case BExEntries.DrillDown : Return BExAddInTexts.DrillDown("")
                Case BExEntries.Exchange : Return BExAddInTexts.ExchangeWith("")
                Case BExEntries.FilterAndDrillDown : Return BExAddInTexts.FilterAndDrillDown
                Case BExEntries.KeepFilter : Return "&" & BExAddInTexts.KeepFilterValue
                Case BExEntries.KeepFilterOnAxis : Return "&" & BExAddInTexts.KeepFilterValueOnAxis
                Case BExEntries.Properties : Return BExAddInTexts.PropertiesWithDots
                Case BExEntries.QueryProperties : Return BExAddInTexts.QueryProperties
                Case BExEntries.RemoveDrillDown : Return BExAddInTexts.RemoveDrillDown
                Case BExEntries.RemoveFilter : Return BExAddInTexts.RemoveFilter
                Case BExEntries.SelectFilterValue : Return BExAddInTexts.SelectFilterValue
                Case BExEntries.SubmitValues : Return BExAddInTexts.SaveValues
                Case BExEntries.SwapAxes : Return BExAddInTexts.SwapAxes
                Case BExEntries.ToggleExceptionState : Return BExAddInTexts.ToggleExceptionState
                Case Else : Return "NoTextAvailable"
            End Select
        End Get
    End Property


#End Region

#Region "Menu Helper Functions"

#Region "Add Menu Item"
    ''' <summary>
    ''' Central gate for the entries built here. The level given to the BExMenuItem constructor is
    ''' always replaced: submenu entries take pSubMenuHandle, the level of the most recent caption,
    ''' and all other entries take 0. An entry is stored only when its visibility is not Never, and
    ''' the Boolean result tells the caller whether it was stored.
    ''' </summary>
    Private Function AddMenuItem(ByVal iMenuItem As BExMenuItem, ByVal iIsSubMenu As Boolean) As Boolean
        If iIsSubMenu Then
            iMenuItem.Level = pSubMenuHandle
        Else
            iMenuItem.Level = 0
        End If

        ' Check if a menu should be visible. If so, add it to the collection
        If CheckVisibility(iMenuItem.Visibility) Then
            ' A stored separator clears pEntryExist and any other stored entry sets it.
            ' AddSeparator therefore adds a divider only when a visible non-separator entry came
            ' after the last divider or reset.
            pMenuDefList.Add(iMenuItem)
            If iMenuItem.Text = "-" Then
                pEntryExist = False

            Else
                pEntryExist = True
            End If
            Return True


        End If

        Return False
    End Function


    'context menu with only add local formula
    Protected Sub AddMenuItemAddLocalFormula(ByVal iStructure As BExDimension)
        ' Offers a new local formula on the given structure at top level. Nothing is added when
        ' the item has no data provider.
        If Me.Item.DataProvider IsNot Nothing Then
            Dim cExecuter As BExThreads.BExExecuter
            cExecuter = New BExThreads.ProcessNewLocalFormulaExecuter(iStructure)
            Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.AddLocalFormula, 0, True), False)
        End If
    End Sub

    ''' <summary>
    ''' Top-level entry that hands the grid to ProcessConvertToFormulaExecuter. It is skipped when
    ''' the item has no data provider.
    ''' </summary>
    Protected Sub AddMenuItemConvertToFormula(ByVal iGrid As BExItemGrid)
        If Me.Item.DataProvider IsNot Nothing Then
            Dim cExecuter As BExThreads.BExExecuter
            cExecuter = New BExThreads.ProcessConvertToFormulaExecuter(iGrid)
            Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.ConvertToFormula, 0, True), False)
        End If
    End Sub

    ''' <summary>
    ''' Steps back through ProcessBackExecuter on the item's data provider. Its visibility comes
    ''' from the item's setting for the Back entry rather than being fixed to Always.
    ''' </summary>
    Protected Sub AddMenuItemBack()
        If Me.Item.DataProvider IsNot Nothing Then
            Dim cExecuter As BExThreads.BExExecuter
            cExecuter = New BExThreads.ProcessBackExecuter(Me.Item.DataProvider)
            Me.AddMenuItem(New BExMenuItem(cExecuter, Me.Item.Item(BExEntries.Back), BExAddInTexts.Back, 0, True), False)
        End If
    End Sub

    ''' <summary>
    ''' The reset executer works on the data provider's request, and visibility is looked up under
    ''' BackToStart.
    ''' </summary>
    Protected Sub AddMenuItemBackToStart()
        If Me.Item.DataProvider IsNot Nothing Then
            Dim cExecuter As BExThreads.BExExecuter
            cExecuter = New BExThreads.ProcessResetExecuter(Me.Item.DataProvider.Request)
            Me.AddMenuItem(New BExMenuItem(cExecuter, Me.Item.Item(BExEntries.BackToStart), BExAddInTexts.BackToStart, 0, True), False)
        End If
    End Sub


    ''' <summary>
    ''' Adds a header whose submenu collects the entries added afterwards with iIsSubMenu True. For
    ''' a real caption the counter is bumped first, so the header stays on the current level (0
    ''' unless iSubMenu) while its children get the new number. For example, with pSubMenuHandle at
    ''' 2, the caption sits at level 0 and the following submenu entries get level 3. A separator
    ''' ("-") leaves the counter alone and so stays in the current submenu. Several callers use the
    ''' False result (visibility Never) to skip adding children.
    ''' </summary>
    Protected Function AddMenuItemCaption(ByVal iText As String, ByVal iEntry As BExEntries, Optional ByVal iSubMenu As Boolean = False) As Boolean
        Dim vVisibility As BExVisibility

        If iText <> "-" Then
            pSubMenuHandle += 1
        End If

        If iEntry = BExEntries.Separator Then
            vVisibility = BExVisibility.Always
        Else
            vVisibility = Item.Item(iEntry)
        End If

        Return AddMenuItem(New BExMenuItem(Nothing, Item.Item(iEntry), iText, pSubMenuHandle, True), iSubMenu)
    End Function


    ''' <summary>
    ''' Properties entry for a set of cells. Unlike the local formula entries, it does not check for
    ''' a data provider, and it is always visible.
    ''' </summary>
    Protected Sub AddMenuItemCellPropertiesDialouge(ByVal iCells As BExCell(), Optional ByVal iText As String = "", _
            Optional ByVal iEnableSorting As Boolean = True, Optional ByVal iMember As BExMember = Nothing)

        Dim cExecuter As BExThreads.BExExecuter

        cExecuter = New BExThreads.ProcessCellPropertiesDialogueExecuter(iCells, iText, iEnableSorting, iMember)
        Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.PropertiesWithDots, 0, True), False)
    End Sub


#Region "Local Formula Menu Item Add/Change/Delete"

    ''' <summary>
    ''' The label includes the member text, and the executer receives the member whose local formula
    ''' is to be changed.
    ''' </summary>
    Protected Sub AddMenuItemChangeLocalFormula(ByVal iMember As BExMember)
        If Me.Item.DataProvider IsNot Nothing Then
            Dim cExecuter As BExThreads.BExExecuter
            cExecuter = New BExThreads.ProcessChangeLocalFormulaExecuter(iMember)
            Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.Change(iMember.Text), 0, True), False)
        End If
    End Sub


    ''' <summary>
    ''' Structures get no characteristic properties entry; only plain characteristics do.
    ''' </summary>
    Protected Sub AddMenuItemCharacteristicPropertiesDialouge(ByVal iDimension As BExDimension)

        If Not iDimension.IsStructure Then

            Dim cExecuter As BExThreads.BExExecuter

            cExecuter = New BExThreads.ProcessCharacteristicPropertiesDialogueExecuter(iDimension)
            Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.PropertiesWithDots, 0, True), False)
        End If
    End Sub

    ''' <summary>
    ''' Suppressed when BExUtil.CheckServerFlag returns True for ANA_CTXMNU_NO_TRANS with "X".
    ''' Otherwise the transfer entry works on the data provider's application, not just this data
    ''' provider.
    ''' </summary>
    Protected Sub AddMenuItemCheckValues(ByVal iDataProvider As BExDataProvider)
        If BExUtil.CheckServerFlag("ANA_CTXMNU_NO_TRANS", "X", True) Then
            Exit Sub
        End If

        Dim cExecuter As BExThreads.BExExecuter
        cExecuter = New BExThreads.ProcessCheckValuesExecuter(iDataProvider.Application)
        AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.CheckValue), BExAddInTexts.TransferValues, 0, True), False)
    End Sub

    ''' <summary>
    ''' Design-mode entry whose executer receives the whole item.
    ''' </summary>
    Protected Sub AddMenuItemDeleteItem()
        Dim cExecuter As BExThreads.BExExecuter
        cExecuter = New BExThreads.ProcessDeleteExecuter(Me.Item)
        Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.DeleteItem, 0, True), False)
    End Sub

    ''' <summary>
    ''' Uses the nested LocalFormulaDeletor rather than a BExThreads executer. The label contains
    ''' the member text.
    ''' </summary>
    Protected Sub AddMenuItemDeleteLocalFormula(ByVal iMember As BExMember)

        If Me.Item.DataProvider IsNot Nothing Then
            Dim cExecuter As BExThreads.BExExecuter
            cExecuter = New LocalFormulaDeletor(iMember)
            Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.Delete(iMember.Text), 0, True), False)
        End If
    End Sub

#End Region

#Region "Message List renderer"
    ''' <summary>
    ''' The six message-list builders differ only in message type (success, information, warning)
    ''' and in the final flag: True to display that type and False to hide it. Each passes
    ''' Item.OnFrontendDataChanged as callback and goes into the current submenu. iLevel reaches
    ''' BExMenuItem but is replaced by AddMenuItem.
    ''' </summary>
    Protected Sub AddMenuItemDisplaySuccess(Optional ByVal iLevel As Integer = 0)
        Dim cExecuter As BExThreads.BExExecuter = New BExThreads.ProcessRenderMessageList(AddressOf Item.OnFrontendDataChanged, _
                                                               BExMessage.MessageType.Success, _
                                                               Item, True)
        Me.AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.DisplaySuccess), BExAddInTexts.DisplaySuccessMessages, iLevel, True), True)
    End Sub
    Protected Sub AddMenuItemDisplayInformation(Optional ByVal iLevel As Integer = 0)
        Dim cExecuter As BExThreads.BExExecuter = New BExThreads.ProcessRenderMessageList(AddressOf Item.OnFrontendDataChanged, _
                                                               BExMessage.MessageType.Information, _
                                                               Item, True)
        Me.AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.DisplayInformation), BExAddInTexts.DisplayInformation, iLevel, True), True)
    End Sub
    Protected Sub AddMenuItemDisplayWarnings(Optional ByVal iLevel As Integer = 0)
        Dim cExecuter As BExThreads.BExExecuter = New BExThreads.ProcessRenderMessageList(AddressOf Item.OnFrontendDataChanged, _
                                                               BExMessage.MessageType.Warning, _
                                                               Item, True)
        Me.AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.DisplayWarnings), BExAddInTexts.DisplayWarnings, iLevel, True), True)
    End Sub
    ''' <summary>
    ''' The do-not-display variants pass False as the last argument of ProcessRenderMessageList.
    ''' </summary>
    Protected Sub AddMenuItemDoNotDisplaySuccess(Optional ByVal iLevel As Integer = 0)
        Dim cExecuter As BExThreads.BExExecuter = New BExThreads.ProcessRenderMessageList(AddressOf Item.OnFrontendDataChanged, _
                                                               BExMessage.MessageType.Success, _
                                                               Item, False)
        Me.AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.DoNotDisplaySuccess), BExAddInTexts.DoNotDisplaySuccessMessages, iLevel, True), True)
    End Sub
    Protected Sub AddMenuItemDoNotDisplayInformation(Optional ByVal iLevel As Integer = 0)
        Dim cExecuter As BExThreads.BExExecuter = New BExThreads.ProcessRenderMessageList(AddressOf Item.OnFrontendDataChanged, _
                                                               BExMessage.MessageType.Information, _
                                                               Item, False)
        Me.AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.DoNotDisplayInformation), BExAddInTexts.DoNotDisplayInformation, iLevel, True), True)
    End Sub
    Protected Sub AddMenuItemDoNotDisplayWarnings(Optional ByVal iLevel As Integer = 0)
        Dim cExecuter As BExThreads.BExExecuter = New BExThreads.ProcessRenderMessageList(AddressOf Item.OnFrontendDataChanged, _
                                                               BExMessage.MessageType.Warning, _
                                                               Item, False)
        Me.AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.DoNotDisplayWarnings), BExAddInTexts.DoNotDisplayWarnings, iLevel, True), True)
    End Sub

#End Region

#Region "Drill Down functions"

    ''' <summary>
    ''' Moves a dimension onto the columns axis. It is skipped when the dimension is already there
    ''' or does not allow aggregation. The parent dimension's InfoObject, or an empty string without
    ''' a parent, goes to ProcessExpandExecuter. With iLevel 0 the label is the full text with the
    ''' dimension name inside; any other value gives just the dimension text for use under a
    ''' caption. In both cases the entry is added as a submenu entry.
    ''' </summary>
    Protected Sub AddMenuItemDrillAcross(ByVal iDimension As BExDimension, Optional ByVal iLevel As Integer = 0, Optional ByVal iParentDimension As BExDimension = Nothing)
        If iDimension.Axis <> BExDimension.BExAxis.cAxisColumns And iDimension.AggregationAllowed Then
            Dim vAxis As BExDimension.BExAxis
            Dim vInfoObject As String
            If Not iParentDimension Is Nothing Then
                vInfoObject = iParentDimension.InfoObject
            Else
                vInfoObject = ""
            End If

            vAxis = BExDimension.BExAxis.cAxisColumns
            Dim cExecuter As BExThreads.BExExecuter
            cExecuter = New BExThreads.ProcessExpandExecuter(iDimension, vAxis, vInfoObject)
            If iLevel = 0 Then
                Me.AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.DrillAcross), BExAddInTexts.DrillAcross(iDimension.Text), iLevel, True), True)
            Else ' submenu
                Me.AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.DrillAcross), iDimension.Text, iLevel, True), True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AddMenuItemDrillAcross for the rows axis. As a submenu entry (the default), only
    ''' the dimension text is shown because the caption already names the action. At top level the
    ''' full drill-down label is used.
    ''' </summary>
    Protected Sub AddMenuItemDrillDown(ByVal iDimension As BExDimension, Optional ByVal iIsSubMenu As Boolean = True, Optional ByVal iParentDimension As BExDimension = Nothing)
        If iDimension.Axis <> BExDimension.BExAxis.cAxisRows And iDimension.AggregationAllowed Then

            Dim vAxis As BExDimension.BExAxis
            Dim vInfoObject As String

            If Not iParentDimension Is Nothing Then
                vInfoObject = iParentDimension.InfoObject
            Else
                vInfoObject = ""
            End If

            vAxis = BExDimension.BExAxis.cAxisRows
            Dim cExecuter As BExThreads.BExExecuter
            cExecuter = New BExThreads.ProcessExpandExecuter(iDimension, vAxis, vInfoObject)
            If iIsSubMenu Then
                Me.AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.DrillDown), iDimension.Text, 0, True), iIsSubMenu)
            Else
                Me.AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.DrillDown), BExAddInTexts.DrillDown(iDimension.Text), 0, True), iIsSubMenu)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Offered for the same dimensions as drill down (not on rows, aggregation allowed) and shares
    ''' the DrillDown visibility setting. The executer also receives this item.
    ''' </summary>
    Protected Sub AddMenuItemDrillAcrossSheets(ByVal iDimension As BExDimension)
        If iDimension.Axis <> BExDimension.BExAxis.cAxisRows And iDimension.AggregationAllowed Then
            Dim cExecuter As BExThreads.BExExecuter
            cExecuter = New BExThreads.ProcessDrillAcrossSheetsExecuter(iDimension, Me.pItem)
            Me.AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.DrillDown), BExAddInTexts.DrillAcrossSheets(iDimension.Text), 0, True), False)
        End If
    End Sub

    ''' <summary>
    ''' Builds the exchange submenu only when its caption is visible. Each other dimension of the
    ''' request, structures included, becomes an entry that exchanges it with iDimension. Dimensions
    ''' with the same InfoObject are skipped, so a request with four distinct dimensions yields
    ''' three entries.
    ''' </summary>
    Protected Sub AddMenuItemExchange(ByVal iDimension As BExDimension)
        If Me.AddMenuItemCaption(BExAddInTexts.ExchangeWith(iDimension.Text), BExEntries.Exchange) Then
            Dim vDimension As BExDimension
            For Each vDimension In Item.DataProvider.Request.Dimensions
                If vDimension.InfoObject <> iDimension.InfoObject Then
                    Dim cExecuter As BExThreads.BExExecuter
                    cExecuter = New BExThreads.ProcessExchangeExecuter(Item.DataProvider.Request.Dimensions, iDimension.InfoObject, vDimension.InfoObject)
                    AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.Exchange), vDimension.Text, 0, True), True)
                End If
            Next
        End If
    End Sub


    'Expand hierarchy node to a level
    Protected Sub AddMenuItemExpandToLevel(ByVal iDimension As BExDimension)
        ' The caption's return value is not checked. One submenu entry per hierarchy level from 1
        ' to MaxTLevel follows, and levels without text are skipped; with MaxTLevel 0 only the
        ' caption is added.
        AddMenuItemCaption(BExAddInTexts.ExpandToLevel, BExEntries.ExpandToLevel) 'Create "expand to level" header menu

        Dim cExecuter As BExThreads.BExExecuter
        Dim valueText As String
        For i As Integer = 1 To iDimension.MaxTLevel
            cExecuter = New BExThreads.ProcessExpandToLevelExecuter(iDimension, i)
            valueText = iDimension.TLevelText(i)

            If valueText <> "" Then
                AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, valueText, 0, True), True)
            End If

        Next


    End Sub

    'Expand node to the universal hierarchy
    Protected Sub AddMenuItemExpandToUhry(ByVal iAreas As Object, ByVal iDimension As BExDimension)
        ' Offers to expand a characteristic cell along the universal hierarchy to the
        ' characteristic placed directly after it. A null areas object also ends the method here.
        If iAreas Is Nothing OrElse iAreas.count > 1 Then
            'cancel if more than one range is selected
            Exit Sub
        End If

        ' Only the first range is used. Symbols is indexed one higher than the item coordinates,
        ' while Formats.SubSet below uses them unchanged.
        Dim vSelectionItem As Object = iAreas(1)
        Dim vCoordinate As Point = Item.GetItemCoordinates(vSelectionItem.Column, vSelectionItem.Row)
        Dim vSymbol As BExSymbol = Item.DataProvider.Result.Symbols(vCoordinate.X + 1, vCoordinate.Y + 1)
        If vSymbol IsNot Nothing Then
            ' check if format = aggregated item --> cancel
            Try
                ' A cell formatted with style SAPBEXaggItem ends the method without an entry. A
                ' failure while reading the formats is swallowed, and the method carries on as if
                ' the check had passed.
                For Each vFormat As BExFormat In Item.DataProvider.Result.Formats.SubSet(vCoordinate.X, vCoordinate.Y, vCoordinate.X, vCoordinate.Y)
                    If vFormat.Style = "SAPBEXaggItem" Then Exit Sub
                Next
            Catch ex As Exception

            End Try

            ' Attribute and caption cells produce nothing here; only characteristic cells can get
            ' the entry.
            Select Case vSymbol.Type
                Case BExSymbol.SymbolType.cAttribute, BExSymbol.SymbolType.cCaption
                Case BExSymbol.SymbolType.cCharacteristic

                    Dim vExpandType As String = "U"
                    Dim vHierarchyExpand As String = Nothing
                    Dim vDimensions As System.Collections.IEnumerable = Nothing
                    ' The dimensions to search are those on the cell's own axis, and only if the
                    ' request properties enable the universal hierarchy for that axis. Otherwise
                    ' vDimensions stays Nothing and the method ends.
                    If iDimension.Axis = BExDimension.BExAxis.cAxisRows And Item.DataProvider.Request.Properties.UniversalHierarchyOnRows Then
                        vDimensions = iDimension.Request.Dimensions.RowDimensions
                    End If

                    If iDimension.Axis = BExDimension.BExAxis.cAxisColumns And Item.DataProvider.Request.Properties.UniversalHierarchyOnColumns Then
                        vDimensions = iDimension.Request.Dimensions.ColumnDimensions
                    End If

                    If vDimensions Is Nothing Then Exit Sub

                    ' Identify the next characteristic following the key figures
                    For Each vNextDimension As BExDimension In vDimensions
                        If vNextDimension.InfoObject = iDimension.InfoObject Then
                            ' ignore the "base" characteristic
                        ElseIf Not vNextDimension.IsStructure And vNextDimension.Posit > iDimension.Posit Then
                            ' Only a non-structure dimension at exactly Posit + 1 qualifies. For a
                            ' base at Posit 2, a dimension at 3 adds the entry, whereas one at 4
                            ' alone leaves vHierarchyExpand Nothing and nothing is added.
                            ' Enumeration order does not matter because each later candidate is
                            ' still checked until a match is found.
                            If vNextDimension.Posit = iDimension.Posit + 1 Then
                                'only the immediately following characteristic is used
                                vHierarchyExpand = vNextDimension.InfoObject
                            End If

                            If Not vHierarchyExpand Is Nothing Then
                                'if not next level in hierarchy, hierarchy expand is nothing --> item not added
                                Dim vColumn As Integer = vSymbol.X
                                Dim vRow As Integer = vSymbol.Y
                                Dim cExecuter As BExThreads.BExExecuter

                                ' The executer receives the symbol's position, the fixed expand
                                ' type "U", and the symbol's X and Y. The label names the
                                ' InfoObject of the next characteristic. Exit For stops after the
                                ' first match, so at most one entry is added.
                                cExecuter = New BExThreads.ProcessExpandToUhry(iDimension, vSymbol.Position, vExpandType, vColumn, vRow)
                                AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.ExpandToUhry), BExAddInTexts.ExpandToUhry(vHierarchyExpand), 0, True), False)
                                Exit For
                            End If
                        End If
                    Next
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Uses the same single-range and aggregated-format checks as AddMenuItemExpandToUhry. Both
    ''' branches create the same executer type with the symbol position: attribute and caption cells
    ''' get the collapse label, and characteristic cells get the expand label. Other symbol types
    ''' get no entry.
    ''' </summary>
    Protected Sub AddMenuItemExpandCollapse(ByVal iAreas As Object, ByVal iDimension As BExDimension)
        If iAreas Is Nothing OrElse iAreas.count > 1 Then
            'cancel if more than one range is selected
            Exit Sub
        End If

        Dim vSelectionItem As Object = iAreas(1)
        Dim vCoordinate As Point = Item.GetItemCoordinates(vSelectionItem.Column, vSelectionItem.Row)
        Dim vSymbol As BExSymbol = Item.DataProvider.Result.Symbols(vCoordinate.X + 1, vCoordinate.Y + 1)
        If vSymbol IsNot Nothing Then
            ' check if format = aggregated item --> cancel
            Try
                For Each vFormat As BExFormat In Item.DataProvider.Result.Formats.SubSet(vCoordinate.X, vCoordinate.Y, vCoordinate.X, vCoordinate.Y)
                    If vFormat.Style = "SAPBEXaggItem" Then Exit Sub
                Next
            Catch ex As Exception

            End Try

            Select Case vSymbol.Type
                Case BExSymbol.SymbolType.cAttribute, BExSymbol.SymbolType.cCaption
                    Dim cExecuter As BExThreads.BExExecuter
                    cExecuter = New BExThreads.ProcessExandCollapseExecuter(iDimension, vSymbol.Position)
                    AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.CollapseHierarchyNode, 0, True), False)

                Case BExSymbol.SymbolType.cCharacteristic
                    Dim cExecuter As BExThreads.BExExecuter
                    cExecuter = New BExThreads.ProcessExandCollapseExecuter(iDimension, vSymbol.Position)
                    AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.ExpandHierarchyNode, 0, True), False)

            End Select
        End If


    End Sub

#End Region

#Region "Explain Keyfigure"
    Protected Sub AddMenuItemExplain(ByVal iCoordinate As Point)
        ' We get the display (matrix) coordinates of the cell here!
        ' However, for explain we need the data (cube) coordinates, so we map them.
        If Item.DataProvider IsNot Nothing Then
            Dim vCoordinate As Point = New Point(Item.DataProvider.Result.Grid.CellColumn(iCoordinate.X, iCoordinate.Y), Item.DataProvider.Result.Grid.CellRow(iCoordinate.X, iCoordinate.Y))
            Dim cExecuter As BExThreads.BExExecuter
            ' The mapped point carries the data column in X and the data row in Y, which
            ' ExplainKeyfigure writes into its URL as DATA_COLUMN and DATA_ROW.
            cExecuter = New ExplainKeyfigure(Item.DataProvider, vCoordinate)
            AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.Explain, 0, True), False)
        End If
    End Sub

    ''' <summary>
    ''' One candidate condition: the operator, the internal numeric value and the text shown in the
    ''' label. Because this is a structure, each ArrayList.Add stores a boxed copy, so one variable
    ''' can be reused and only its operator changed between adds.
    ''' </summary>
    Private Structure OpertaorValue
        Public [Operator] As BExFactor.BExFactorOperator
        Public Value As Double
        Public ValueExternal As String
    End Structure
#End Region

#Region "Conditions"
    ''' <summary>
    ''' Builds condition suggestions for a data cell. When exactly one axis carries characteristics,
    ''' a submenu of ready-made conditions plus threshold and dialog entries is added. Otherwise a
    ''' single dialog entry is offered. A null cell adds nothing.
    ''' </summary>
    Protected Sub AddMenuItemCreateCondition(ByVal iCell As BExCell, ByVal iValue As Double)
        If iCell Is Nothing Then
            Exit Sub
        End If

        Dim cExecuter As BExThreads.BExExecuter
        Dim vOperators As ArrayList
        Dim vOperatorValue As OpertaorValue
        Dim vScaling As Integer
        Dim vValue As Double
        Dim vValueExternal As String
        Dim vPrecision As Integer
        Dim vIsRow As Boolean
        Dim vIsColumn As Boolean
        Dim vDimension As BExDimension

        If Item.DataProvider IsNot Nothing Then
            vOperators = New ArrayList
            ' A scaling factor of -1 is treated as 0. The value is multiplied by 10^scaling and
            ' parsed back from its string form, so 1.5 with scaling 3 becomes 1500. A negative
            ' precision is replaced by 5 before the external text is produced.
            vScaling = iCell.ScalingFactor
            If vScaling = -1 Then vScaling = 0
            vValue = CDbl(" " & CStr(iValue * 10 ^ vScaling))
            vValueExternal = Nothing
            vPrecision = iCell.Precision
            If vPrecision < 0 Then vPrecision = 5
            BExHWINDCondition.DoubleInternalToExternal(vValue, vPrecision, vValueExternal)

            ' Records whether any non-structure dimension sits on the columns axis and whether any
            ' sits on the rows axis.
            For Each vDimension In pItem.DataProvider.Request.Dimensions
                If vDimension.Axis = BExDimension.BExAxis.cAxisColumns And Not vDimension.IsStructure Then vIsColumn = True
                If vDimension.Axis = BExDimension.BExAxis.cAxisRows And Not vDimension.IsStructure Then vIsRow = True
            Next

            ' True when exactly one of the two axes carries characteristics. And binds tighter
            ' than Or, so this reads as (column and not row) or (not column and row).
            If vIsColumn And Not vIsRow Or Not vIsColumn And vIsRow Then
                AddMenuItemCaption(BExAddInTexts.CreateCondition, BExEntries.CreateCondition)

                ' Comparison entries use the cell value: less than, greater than, less or equal,
                ' and greater or equal. Equal is added only when the cell value is exactly 0.
                vOperatorValue.Value = vValue
                vOperatorValue.ValueExternal = vValueExternal
                vOperatorValue.Operator = BExFactor.BExFactorOperator.cCOLT
                vOperators.Add(vOperatorValue)
                vOperatorValue.Operator = BExFactor.BExFactorOperator.cCOGT
                vOperators.Add(vOperatorValue)
                vOperatorValue.Operator = BExFactor.BExFactorOperator.cCOLE
                vOperators.Add(vOperatorValue)
                vOperatorValue.Operator = BExFactor.BExFactorOperator.cCOGE
                vOperators.Add(vOperatorValue)
                If iValue = 0 Then
                    vOperatorValue.Operator = BExFactor.BExFactorOperator.cCOEQ
                    vOperators.Add(vOperatorValue)
                End If

                ' The remaining four operators use psThreshold instead of the cell value, read
                ' when the menu is built. A threshold set later affects only menus built
                ' afterwards.
                vOperatorValue.Value = psThreshold
                vOperatorValue.ValueExternal = CStr(vOperatorValue.Value)
                vOperatorValue.Operator = BExFactor.BExFactorOperator.cCOabweich
                vOperators.Add(vOperatorValue)
                vOperatorValue.Operator = BExFactor.BExFactorOperator.cCOSEDelt
                vOperators.Add(vOperatorValue)
                vOperatorValue.Operator = BExFactor.BExFactorOperator.cCOPerOref
                vOperators.Add(vOperatorValue)
                vOperatorValue.Operator = BExFactor.BExFactorOperator.cCOPerVref
                vOperators.Add(vOperatorValue)

                ' The label is the cell text plus the operator text with the external value. The
                ' executer gets the internal value and the first character of Excel's decimal
                ' separator.
                For Each vOperatorValue In vOperators
                    Dim vConditionText As String = iCell.Text & " " & BExAddInTexts.OperatorText(vOperatorValue.Operator, vOperatorValue.ValueExternal)
                    cExecuter = New CreateCondition(iCell, vOperatorValue.Operator, vOperatorValue.Value, vConditionText, CChar(BExConnect.ExcelApplication.DecimalSeparator))
                    Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, vConditionText, 0, True), True)
                Next

                ' The GetThreshold entry only updates the shared psThreshold and creates no
                ' condition.
                cExecuter = New GetThreshold()
                Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.SetThreshold, 0, True), True)

                cExecuter = New CreateProcessConditionDialog(iCell.Cells.Request)
                Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.ViaDialog, 0, True), True)
            Else
                cExecuter = New CreateProcessConditionDialog(iCell.Cells.Request)
                ' With no characteristic axis, or with characteristics on both axes, a single
                ' top-level dialog entry is added. It is disabled when the data provider reports
                ' conditions as not possible.
                Dim vMenuItem As BExMenuItem = New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.CreateCondition, 0, True)
                vMenuItem.Enabled = Item.DataProvider.ConditionsPossible
                Me.AddMenuItem(vMenuItem, False)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Lists each existing condition of the request with its state in a submenu. Nothing is added
    ''' without a data provider or when the request has no conditions. The conditions are first
    ''' copied into an ArrayList, and the entries are built from that copy.
    ''' </summary>
    Protected Sub AddMenuItemCurrentConditions()
        If Me.Item.DataProvider IsNot Nothing AndAlso pItem.DataProvider.Request.Conditions.Count > 0 Then
            Dim cExecuter As BExThreads.BExExecuter
            AddMenuItemCaption(BExAddInTexts.ToggleConditionState, BExEntries.CurrentConditions)
            Dim vConditions As New ArrayList
            Dim vCondition As BExCondition
            For Each vCondition In pItem.DataProvider.Request.Conditions
                vConditions.Add(vCondition)
            Next
            For Each vCondition In vConditions
                ' The label is the condition text followed by its state text in parentheses.
                Dim vConditionText As String = vCondition.Text & " (" & BExAddInTexts.BExConditionState(vCondition.Active) & ")"
                cExecuter = New ToggleConditionState(vCondition)
                Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, vConditionText, 0, True), True)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Executer that creates one condition on the cell's request from the chosen operator and
    ''' value. For the plain comparison operators it ties the condition to characteristics. It then
    ''' sends the condition to the server, activates it and re-renders the application.
    ''' </summary>
    Private Class CreateCondition
        Inherits BExThreads.BExExecuter

        Private pValue As Double
        Private pValueExternal As Double
        Private pCell As BExCell
        Private pText As String
        Private pDPChar As Char
        Private pOperator As BExFactor.BExFactorOperator

        Friend Sub New(ByVal iCell As BExCell, ByVal iOperator As BExFactor.BExFactorOperator, ByVal iValue As Double, ByVal iText As String, ByVal iDPChar As Char)
            MyBase.New()
            pDPChar = iDPChar
            pCell = iCell
            pOperator = iOperator
            pValue = iValue
            pText = iText

        End Sub

        Public Overrides Sub Execute()
            Dim vCondition As BExCondition

            ' A wait cursor is shown for the whole operation, and the Finally block restores the
            ' default cursor even on failure.
            BExConnect.Cursor = BExConnect.MousePointer.Wait

            Try
                vCondition = pCell.Cells.Request.Conditions.AddNew
                vCondition.Text = pText
                Dim vPrecision As String = "0.##########"
                Dim vConvert As String = CStr(pValue)
                ' The factor uses the cell's two members, a positive sign, and the value as a
                ' string in the current culture.
                vCondition.Factors.NewFactor(pCell.Member1, pCell.Member2, pOperator, BExFactor.BExFactorSign.cPositive, CStr(pValue), "", "", "", "", "")


                ' Threshold-based operators keep the characteristic assignment the new condition
                ' was created with. Comparison operators get the innermost characteristics
                ' assigned below.
                If pOperator <> BExFactor.BExFactorOperator.cCOPerOref _
                    And pOperator <> BExFactor.BExFactorOperator.cCOPerVref _
                    And pOperator <> BExFactor.BExFactorOperator.cCOabweich _
                    And pOperator <> BExFactor.BExFactorOperator.cCOSEDelt Then


                    Dim vRowdim As BExDimension = Nothing
                    Dim vPosit As Integer
                    ' Picks the non-structure row dimension with the highest Posit above 0. vPosit
                    ' carries over, so a column dimension is taken only if its Posit exceeds that.
                    ' Example: rows at 1 and 3 give the row dimension at 3; a column at 2 is then
                    ' ignored, while one at 4 is added as well.
                    For Each vdim As BExDimension In pCell.Cells.Request.Dimensions.RowDimensions
                        If Not vdim.IsStructure And vdim.Posit > vPosit Then
                            vRowdim = vdim
                            vPosit = vRowdim.Posit
                        End If
                    Next

                    Dim vColdim As BExDimension = Nothing
                    For Each vdim As BExDimension In pCell.Cells.Request.Dimensions.ColumnDimensions
                        If Not vdim.IsStructure And vdim.Posit > vPosit Then
                            vColdim = vdim
                            vPosit = vColdim.Posit
                        End If
                    Next

                    If vRowdim IsNot Nothing Or vColdim IsNot Nothing Then
                        ' Existing characteristics are cleared only when at least one dimension
                        ' was found, and then the found ones are added.
                        vCondition.Characteristics.DeleteAll() 'alle Merkmale zuruecksetzen

                        If vRowdim IsNot Nothing Then
                            vCondition.Characteristics.NewCharacteristic(vRowdim.InfoObject)
                        End If

                        If vColdim IsNot Nothing Then
                            vCondition.Characteristics.NewCharacteristic(vColdim.InfoObject)
                        End If


                    End If

                End If

                ' Order: send to server, activate, refresh frontend data, then render everything.
                vCondition.UpdateToServer()
                vCondition.SetActive(True)
                pCell.Cells.Request.DataProvider.Application.FrontendUpdate(False, False, Nothing)
                pCell.Cells.Request.DataProvider.Application.Render(Nothing, BExApplication.BExRenderMode.cRenderAll, Nothing)
            Catch ex As Exception

                ' Any failure surfaces as a generic exception carrying only the text Critical
                ' Program Error.
                Throw New Exception("Critical Program Error")
            Finally
                BExConnect.Cursor = BExConnect.MousePointer.Default
            End Try

        End Sub
    End Class

    ''' <summary>
    ''' Prompts for a new threshold, prefilled with the current value.
    ''' </summary>
    Private Class GetThreshold
        Inherits BExThreads.BExExecuter

        Public Sub New()

        End Sub

        Public Overrides Sub Execute()

            Dim vMyInputString As String
            Dim vMyResult As Double

            vMyInputString = InputBox(BExAddInTexts.PleaseEnterTheNewThresholdValue, BExAddInTexts.BusinessExplorer, psThreshold.ToString())


            ' Parses with a new NumberFormatInfo, which is culture-independent, so the decimal
            ' separator must be a period. Input that does not parse, including the empty string
            ' InputBox returns on Cancel, leaves psThreshold unchanged.
            If Double.TryParse(vMyInputString, Globalization.NumberStyles.Float, New NumberFormatInfo, vMyResult) Then
                psThreshold = vMyResult
            End If


        End Sub

    End Class

    ''' <summary>
    ''' Opens the condition dialog in create mode on a condition newly added to the request. The
    ''' form is disposed once the modal dialog closes.
    ''' </summary>
    Private Class CreateProcessConditionDialog
        Inherits BExThreads.BExExecuter

        Private pRequest As BExRequest

        Friend Sub New(ByVal iRequest As BExRequest)
            MyBase.New()
            pRequest = iRequest
        End Sub


        Public Overrides Sub Execute()

            Dim vForm As Form
            vForm = New BExHWINDCondition(pRequest.DataProvider, pRequest.Conditions.AddNew, _
            BExHWINDCondition.BExConditionDisplayMode.Create, False)

            vForm.ShowDialog()
            vForm.Dispose()

        End Sub
    End Class

    ''' <summary>
    ''' Flips the condition's state: an active condition is deactivated, and any other state is
    ''' activated. The condition is looked up again in the request by ElementUId, then frontend data
    ''' is refreshed and everything rendered.
    ''' </summary>
    Private Class ToggleConditionState
        Inherits BExThreads.BExExecuter

        Private pCondition As BExCondition

        Friend Sub New(ByVal iCondition As BExCondition)
            MyBase.New()
            pCondition = iCondition
        End Sub

        Public Overrides Sub Execute()
            BExConnect.Cursor = BExConnect.MousePointer.Wait
            Select Case pCondition.Active
                Case BExCondition.BExConditionState.cActive
                    pCondition.Request.Conditions(pCondition.ElementUId).SetActive(False)
                Case Else
                    pCondition.Request.Conditions(pCondition.ElementUId).SetActive(True)
            End Select
            pCondition.Request.DataProvider.Application.FrontendUpdate(False, False, Nothing)
            pCondition.Request.DataProvider.Application.Render(Nothing, BExApplication.BExRenderMode.cRenderAll, Nothing)
            BExConnect.Cursor = BExConnect.MousePointer.Default
        End Sub
    End Class

#End Region

#Region "Filter and Drill Down"
    ''' <summary>
    ''' Each entry filters iFilterDimension on the given values and drills down iDrillDownDimension.
    ''' Entries go into the current submenu under the visibility of FilterAndDrillDown.
    ''' </summary>
    Protected Sub AddMenuItemFilterAndDrillDown(ByVal iFilterDimension As BExDimension, ByVal iValues As ICollection, ByVal iDrillDownDimension As BExDimension)
        Dim cExecuter As BExThreads.BExExecuter = New BExThreads.ProcessFilterAndDrillDownExecuter(iFilterDimension.Filters, iValues, iDrillDownDimension, iFilterDimension.Axis)
        Dim cBExMenuItem As BExMenuItem = New BExMenuItem(cExecuter, Item.Item(BExEntries.FilterAndDrillDown), iDrillDownDimension.Text, 4, True)
        AddMenuItem(cBExMenuItem, True)
    End Sub
#End Region

#Region "Jump"

    ''' <summary>
    ''' Adds the query documents entry to the current submenu. A submenu separator follows only when
    ''' receivers exist, then one jump entry per receiver carrying the data row, column and
    ''' InfoObject. Receiver entries go into the submenu only if iIsSubMenu is True, and they share
    ''' the FilterAndDrillDown visibility.
    ''' </summary>
    Protected Sub AddMenuItemsJump(ByVal iRecievers As BExRecieverList, _
                                   ByVal iDataRow As Integer, _
                                   ByVal iDataColumn As Integer, _
                                   ByVal iInfoObject As String, _
                                   ByVal iIsSubMenu As Boolean)

        Dim cExecuter As BExThreads.BExExecuter

        cExecuter = New BExThreads.ProcessJumpDocumentsQueryMetaDataExecuter(Item.DataProvider)
        Dim cBExMenuItem As BExMenuItem = New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, _
            BExAddInTexts.QueryDocuments, 4, True)
        AddMenuItem(cBExMenuItem, True)

        If Not iRecievers Is Nothing AndAlso iRecievers.Count > 0 Then
            AddSeparator(True)
        End If

        Dim vReciever As BExReciever
        If Not iRecievers Is Nothing Then
            For Each vReciever In iRecievers
                cExecuter = New BExThreads.ProcessJumpExecuter(vReciever, iDataRow, iDataColumn, iInfoObject)
                cBExMenuItem = New BExMenuItem(cExecuter, Item.Item(BExEntries.FilterAndDrillDown), vReciever.Text, 4, True)
                AddMenuItem(cBExMenuItem, iIsSubMenu)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Entry for further dynamic jump targets. pItem must be a BExItemGrid, because DirectCast
    ''' throws for any other type.
    ''' </summary>
    Protected Sub AddMenuItemJumpMore( _
                                      ByVal iDataRow As Integer, _
                                      ByVal iDataColumn As Integer, _
                                      ByVal iInfoObject As String)


        Dim cExecuter As BExThreads.BExExecuter = New  _
            BExThreads.ProcessJumpMoreExecuter(DirectCast(pItem, BExItemGrid), iDataRow, iDataColumn, iInfoObject)
        Dim cBExMenuItem As BExMenuItem = New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, _
            BExAddInTexts.More, 0, True)
        AddMenuItem(cBExMenuItem, True)
    End Sub

    ' jump documents data for individual cells
    Protected Sub AddMenuItemJumpDocumentsData(ByVal iRequest As BExRequest, _
    ByVal iDataRow As Integer, _
    ByVal iDataColumn As Integer)

        ' Subtracts 1 from the row and column before handing them on. Row 5 and column 3 become 4
        ' and 2, and 0,0 becomes -1,-1, the same pair AddMenuItemJumpDocumentsAllData passes for
        ' all cells.
        Dim cExecuter As BExThreads.BExExecuter = New  _
            BExThreads.ProcessJumpDocumentsDataExecuter(iRequest, iDataRow - 1, iDataColumn - 1)
        Dim cBExMenuItem As BExMenuItem = New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, _
            BExAddInTexts.Documents, 0, True)
        AddMenuItem(cBExMenuItem, True)

    End Sub

    ' Display document data (Master Data)
    Protected Sub AddMenuItemJumpDocumentsMasterData1(ByVal iDimension As BExDimension, ByVal iChavl As String)
        ' Master data documents for the characteristic value iChavl of the dimension.
        Dim cExecuter As BExThreads.BExExecuter = New  _
            BExThreads.ProcessJumpDocumentsMasterDataExecuter(iDimension, iChavl)
        Dim cBExMenuItem As BExMenuItem = New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, _
            BExAddInTexts.Documents, 0, True)
        AddMenuItem(cBExMenuItem, True)
    End Sub

    ' Display document data (Meta Data)
    Protected Sub AddMenuItemJumpDocumentsMetaData(ByVal iDimension As BExDimension, Optional ByVal iAttributeCaption As String = Nothing)
        ' Metadata documents for the dimension, optionally for an attribute given by its caption.
        Dim cExecuter As BExThreads.BExExecuter = New  _
            BExThreads.ProcessJumpDocumentsMetaDataExecuter(iDimension, iAttributeCaption)
        Dim cBExMenuItem As BExMenuItem = New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, _
            BExAddInTexts.Documents, 0, True)
        AddMenuItem(cBExMenuItem, True)
    End Sub

    ' jump documents data for all cells
    Protected Sub AddMenuItemJumpDocumentsAllData(ByVal iRequest As BExRequest)

        Dim cExecuter As BExThreads.BExExecuter = New  _
            BExThreads.ProcessJumpDocumentsDataExecuter(iRequest, -1, -1)
        Dim cBExMenuItem As BExMenuItem = New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, _
            BExAddInTexts.Documents, 0, True)
        AddMenuItem(cBExMenuItem, True)

    End Sub

#End Region

#Region "Keep Filter"
    ''' <summary>
    ''' Both keep-filter builders use ProcessSetFilterValuesExecuter with an empty string. The last
    ''' argument is True here and False for the on-axis variant, and each builder has its own
    ''' visibility entry.
    ''' </summary>
    Protected Sub AddMenuItemKeepFilterValues(ByVal iFilters As BExFilters, ByVal iValues As ICollection)
        Dim cExecuter As BExThreads.BExExecuter
        cExecuter = New BExThreads.ProcessSetFilterValuesExecuter(iFilters, iValues, "", True)
        AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.KeepFilter), "&" & BExAddInTexts.KeepFilterValue, 0, True), False)
    End Sub

    Protected Sub AddMenuItemKeepFilterValuesOnAxis(ByVal iFilters As BExFilters, ByVal iValues As ICollection)
        Dim cExecuter As BExThreads.BExExecuter
        cExecuter = New BExThreads.ProcessSetFilterValuesExecuter(iFilters, iValues, "", False)
        AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.KeepFilterOnAxis), "&" & BExAddInTexts.KeepFilterValueOnAxis, 0, True), False)
    End Sub

#End Region

#Region "Properties Context Menu (DataText)"
    ''' <summary>
    ''' Design-mode properties entry for the whole item, always visible.
    ''' </summary>
    Protected Sub AddMenuItemProperties()
        Dim cExecuter As BExThreads.BExExecuter

        cExecuter = New BExThreads.ProcessItemProperties(Me.Item)
        Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.PropertiesWithDots, 0, True), False)
    End Sub

    ''' <summary>
    ''' Query properties dialog for the item's data provider; skipped without one.
    ''' </summary>
    Protected Sub AddMenuItemQueryPropertiesDialog()

        If Me.Item.DataProvider IsNot Nothing Then
            Dim cExecuter As BExThreads.BExExecuter
            cExecuter = New BExThreads.ProcessQueryPropertiesDialogueExecuter(Me.Item.DataProvider)
            AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.QueryProperties), BExAddInTexts.QueryProperties, 0, True), False)
        End If
    End Sub

#End Region


    ''' <summary>
    ''' The application refresh entry appears when either server state check fails. The
    ''' single-data-provider refresh appears only when the application supports it and the item's
    ''' data provider exists and is not online. Both entries can appear together.
    ''' </summary>
    Protected Sub AddMenuItemRefresh(ByVal iApplication As BExApplication)
        Dim vServerReadyAll As Boolean = Me.Item.Application.ServerStateExists
        Dim vServerReadyOne As Boolean = Me.Item.Application.ServerStateExistsForAllDataProviders

        '  Refresh Application
        If Not vServerReadyAll OrElse Not vServerReadyOne Then
            Dim cExecuter As BExThreads.BExExecuter
            cExecuter = New BExThreads.ProcessRefreshExecuter(iApplication, True)
            Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.Refresh, 0, True), False)
        End If

        'Refresh Data Provider
        If Me.Item.Application.Properties.SupportSingleDataProviderRefresh Then
            If Me.Item.DataProvider IsNot Nothing AndAlso Not Me.Item.DataProvider.Online Then
                Dim cExecuter As BExThreads.BExExecuter
                cExecuter = New BExThreads.ProcessDataProviderRefreshExecuter(Me.Item.DataProvider)
                Me.AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.RefreshThisQuery, 0, True), _
                    False)
            End If
        End If
    End Sub
#Region "Drilldown related functions"
    ''' <summary>
    ''' Moves the dimension to the free axis with an empty InfoObject. It is skipped when the
    ''' dimension is already free or not aggregatable.
    ''' </summary>
    Protected Sub AddMenuItemRemoveDrillDown(ByVal iDimension As BExDimension)
        If iDimension.Axis <> BExDimension.BExAxis.cAxisFree And iDimension.AggregationAllowed Then
            Dim cExecuter As BExThreads.BExExecuter
            cExecuter = New BExThreads.ProcessExpandExecuter(iDimension, BExDimension.BExAxis.cAxisFree, "")
            AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.RemoveDrillDown, 0, True), False)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Only offered while the dimension has an active filter selection.
    ''' </summary>
    Protected Sub AddMenuItemRemoveFilter(ByVal iFilters As BExFilters)
        If Not iFilters.Dimension.ActiveSelection = BExDimension.BExFilterSelection.cNone Then
            Dim cExecuter As BExThreads.BExExecuter
            cExecuter = New BExThreads.ProcessRemoveFilterExecuter(iFilters, False)
            AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.RemoveFilter), BExAddInTexts.RemoveFilter, 0, False), False)
        End If
    End Sub

    ''' <summary>
    ''' Opens the dimension's filter value selector through the nested SelectFilterValue executer.
    ''' </summary>
    Protected Sub AddMenuItemSelectFilterValue(ByVal iDimension As BExDimension)
        AddMenuItem(New BExMenuItem(New SelectFilterValue(iDimension), Item.Item(BExEntries.SelectFilterValue), BExAddInTexts.SelectFilterValue, 0, True), False)
    End Sub

    ''' <summary>
    ''' The swap entry needs a data provider, because the executer works on its request.
    ''' </summary>
    Protected Sub AddMenuItemSwapAxes()
        If Me.Item.DataProvider IsNot Nothing Then
            AddMenuItem(New BExMenuItem(New SwapAxes(Me.Item.DataProvider.Request), Item.Item(BExEntries.SwapAxes), BExAddInTexts.SwapAxes, 0, True), False)
        End If
    End Sub

    Private Class SelectFilterValue
        Inherits BExThreads.BExExecuter

        Private pDimension As BExDimension

        Friend Sub New(ByVal iDimension As BExDimension)
            MyBase.New()
            pDimension = iDimension
        End Sub

        Public Overrides Sub Execute()
            pDimension.Filters.InvokeSelector()
        End Sub
    End Class

    ''' <summary>
    ''' Rows become columns and columns become rows; the free characteristics stay free.
    ''' </summary>
    Private Class SwapAxes
        Inherits BExThreads.BExExecuter

        Private pRequest As BExRequest

        Friend Sub New(ByVal iRequest As BExRequest)
            MyBase.New()
            pRequest = iRequest
        End Sub

        ''' <summary>
        ''' Builds the new navigation state from the current one: column InfoObjects become the row
        ''' list, row InfoObjects the column list, and free dimensions the free list. All three
        ''' lists are then applied in one SetNavigationState call.
        ''' </summary>
        Public Overrides Sub Execute()
            Dim vRows As New ArrayList
            Dim vColumns As New ArrayList
            Dim vFree As New ArrayList
            For Each vDimension As BExDimension In pRequest.Dimensions.ColumnDimensions
                vRows.Add(vDimension.InfoObject)
            Next
            For Each vDimension As BExDimension In pRequest.Dimensions.RowDimensions
                vColumns.Add(vDimension.InfoObject)
            Next
            For Each vDimension As BExDimension In pRequest.Dimensions
                If vDimension.Axis = BExDimension.BExAxis.cAxisFree Then vFree.Add(vDimension.InfoObject)
            Next
            pRequest.Dimensions.SetNavigationState(vRows, vColumns, vFree, True)
        End Sub
    End Class

#Region "Sort"
    ''' <summary>
    ''' Sort entries go into the current submenu. The executer gets the sort type, the direction and
    ''' the sort object, which is empty for characteristic sorts and a member's ElementUID for key
    ''' figure sorts.
    ''' </summary>
    Protected Sub AddMenuItemSort(ByVal iDimension As BExDimension, ByVal iSortType As BExDimension.BExSortType, ByVal iSortDirection As BExDimension.BExSortDirection, ByVal iSortObject As String, ByVal iText As String)

        Dim cExecuter As BExThreads.BExExecuter = New BExThreads.ProcessSortExecuter(iDimension, iSortType, iSortDirection, iSortObject)
        Dim cBExMenuItem As BExMenuItem = New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, iText, 3, True)
        AddMenuItem(cBExMenuItem, True)
    End Sub
#End Region


    Protected Sub AddMenuItemSubmitValues(ByVal iApplication As BExApplication)
        If BExUtil.CheckServerFlag("ANA_CTXMNU_NO_SAVE", "X", True) Then
            Exit Sub
        End If

        Dim cExecuter As BExThreads.BExExecuter
        cExecuter = New BExThreads.ProcessSubmitValuesExecuter(iApplication)
        AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.SaveValues, 0, True), False)
    End Sub

    Protected Sub AddMenuItemResetValues(ByVal iApplication As BExApplication)
        If BExUtil.CheckServerFlag("ANA_CTXMNU_NO_RESET", "X", True) Then
            Exit Sub
        End If

        Dim cExecuter As BExThreads.BExExecuter
        cExecuter = New BExThreads.ProcessResetValuesExecuter(iApplication)
        AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.ResetValues, 0, True), False)
    End Sub

    Protected Sub AddMenuItemResetExcelValues(ByVal iDataProvider As BExDataProvider)
        If BExUtil.CheckServerFlag("ANA_CTXMNU_NO_RESET", "X", True) Then
            Exit Sub
        End If

        Dim cExecuter As BExThreads.BExExecuter
        cExecuter = New BExThreads.ProcessResetExcelValuesExecuter(iDataProvider.Application)
        AddMenuItem(New BExMenuItem(cExecuter, BExMenuItem.BExVisibility.Always, BExAddInTexts.ResetExcelValues, 0, True), False)
    End Sub
#Region "Condition and Exception"
    ''' <summary>
    ''' The label follows the current state: Deactivate when active, Activate otherwise. Both
    ''' branches use the same toggle executer and the visibility of ChangeException.
    ''' </summary>
    Protected Sub AddMenuItemToggleConditionState(ByVal iCondition As BExCondition)
        Dim cExecuter As BExThreads.BExExecuter
        If iCondition.Active = BExCondition.BExConditionState.cActive Then
            cExecuter = New BExThreads.ProcessToggleConditionStateExecuter(iCondition)
            AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.ChangeException), BExAddInTexts.Deactivate, 0, True), False)
        Else
            cExecuter = New BExThreads.ProcessToggleConditionStateExecuter(iCondition)
            AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.ChangeException), BExAddInTexts.Activate, 0, True), False)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for exceptions, based on their Boolean Active flag.
    ''' </summary>
    Protected Sub AddMenuItemToggleExceptionState(ByVal iException As BExException)

        Dim cExecuter As BExThreads.BExExecuter
        If iException.Active Then
            cExecuter = New BExThreads.ProcessToggleExceptionStateExecuter(iException)
            AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.ChangeException), BExAddInTexts.Deactivate, 0, True), False)
        Else
            cExecuter = New BExThreads.ProcessToggleExceptionStateExecuter(iException)
            AddMenuItem(New BExMenuItem(cExecuter, Item.Item(BExEntries.ChangeException), BExAddInTexts.Activate, 0, True), False)
        End If
    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Adds a separator on the current level, or in the current submenu when iSubMenu is True, but
    ''' only after a visible real entry; see AddMenuItem.
    ''' </summary>
    Protected Sub AddSeparator(Optional ByVal iSubMenu As Boolean = False)
        If pEntryExist Then
            AddMenuItemCaption("-", BExEntries.Separator, iSubMenu)
        End If
    End Sub

#End Region

#Region "MenuBuilder"
    ''' <summary>
    ''' Base menu filling, overridden per item type. The server counts as ready when both state
    ''' checks pass, or when only the per-data-provider check passes if single data provider refresh
    ''' is supported. When ready, nothing is added and False is returned. Otherwise refresh entries
    ''' are added, and the result is True only when the data provider is not online.
    ''' </summary>
    Protected Overridable Function BuildMenu(ByVal iAreas As Object) As Boolean
        Dim vServerReadyAll As Boolean = Item.Application.ServerStateExists
        Dim vServerReadyOne As Boolean = Item.Application.ServerStateExistsForAllDataProviders
        Dim vServerReady As Boolean = False

        If Item.Application.Properties.SupportSingleDataProviderRefresh Then
            If vServerReadyOne Then vServerReady = True
        Else
            If vServerReadyOne AndAlso vServerReadyAll Then vServerReady = True
        End If

        If vServerReady Then
            Return False
        Else
            AddMenuItemRefresh(Item.Application)
            If Item.DataProvider.Online Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' A separator (if a real entry precedes it), followed by Back and Back to start.
    ''' </summary>
    Protected Sub BuildMenuBackAndReset()
        AddSeparator()
        AddMenuItemBack()
        AddMenuItemBackToStart()
    End Sub

    ''' <summary>
    ''' Offers the free dimensions under one caption: drill down for the rows axis (the default),
    ''' drill across for any other axis. Nothing is added when no dimension is free or the caption
    ''' is hidden. iDimension is passed on as the parent.
    ''' </summary>
    Protected Sub BuildMenuDrillDown(Optional ByVal iAxis As BExDimension.BExAxis = BExDimension.BExAxis.cAxisRows, Optional ByVal iDimension As BExDimension = Nothing)
        Dim vDimension As BExDimension
        Dim vFreeExists As Boolean = False

        For Each vDimension In Item.DataProvider.Request.Dimensions
            If vDimension.Axis = BExDimension.BExAxis.cAxisFree Then vFreeExists = True
        Next

        If vFreeExists Then
            If AddMenuItemCaption(BExAddInTexts.AddDrillDownAccordingTo, BExEntries.DrillDown) Then
                For Each vDimension In Item.DataProvider.Request.Dimensions
                    If vDimension.Axis = BExDimension.BExAxis.cAxisFree Then
                        If iAxis = BExDimension.BExAxis.cAxisRows Then
                            AddMenuItemDrillDown(vDimension, True, iDimension)
                        Else
                            AddMenuItemDrillAcross(vDimension, 0, iDimension)
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filter-and-drill-down submenu: one entry per free dimension, each filtering iDimension on
    ''' the values selected in iAreas. GetSelectedValues runs again for each entry.
    ''' </summary>
    Protected Sub BuildMenuFilterDrillDown(ByVal iDimension As BExDimension, ByVal iAreas As Object)
        Dim vDimension As BExDimension
        Dim vVisibility As BExMenuItem.BExVisibility
        Dim vFreeExists As Boolean = False

        For Each vDimension In Item.DataProvider.Request.Dimensions
            If vDimension.Axis = BExDimension.BExAxis.cAxisFree Then vFreeExists = True
        Next

        If vFreeExists Then
            vVisibility = Item.ContextMenu.Visibility("140")
            AddMenuItemCaption(BExAddInTexts.FilterAndDrillDown, BExEntries.FilterAndDrillDown)
            For Each vDimension In Item.DataProvider.Request.Dimensions
                If vDimension.Axis = BExDimension.BExAxis.cAxisFree Then
                    AddMenuItemFilterAndDrillDown(iDimension, GetSelectedValues(iDimension, iAreas), vDimension)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Menu for a characteristic caption cell. It adds planning entries, filter selection,
    ''' exchange, drill down or across, remove drill down, swap axes, sorting and properties, then
    ''' the goto submenu. Only the first range is used, and nothing is added when no dimension
    ''' belongs to that cell.
    ''' </summary>
    Protected Sub BuildMenuForCaption(ByVal iAreas As Object)
        Dim vDimension As BExDimension
        Dim vCoordinate As Point = Item.GetItemCoordinates(iAreas.item(1).Column, iAreas.item(1).Row)

        vDimension = Item.DataProvider.Result.Grid.CellDimension(vCoordinate)
        If vDimension IsNot Nothing Then
            BuildMenuPlanning()
            AddMenuItemSelectFilterValue(vDimension)
            AddMenuItemExchange(vDimension)
            BuildMenuDrillDown(vDimension.Axis, vDimension)
            AddMenuItemRemoveDrillDown(vDimension)
            AddMenuItemSwapAxes()
            AddSeparator()
            BuildMenuSort(vDimension)
            AddSeparator()
            AddMenuItemCharacteristicPropertiesDialouge(vDimension)
            AddMenuItemQueryPropertiesDialog()
            ' Row and column 0 together with an empty characteristic value select the metadata
            ' documents branch of BuildMenuRecieverList.
            BuildMenuRecieverList(vDimension.Request, 0, 0, vDimension.InfoObject, "", True, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Goto submenu for a cell: documents for the cell, then the receivers with the dimension's
    ''' InfoObject, or an empty string when no dimension is given.
    ''' </summary>
    Protected Sub BuildMenuRecieverList(ByVal iRequest As BExRequest, ByVal iRow As Integer, ByVal iColumn As Integer, ByVal iInfoObject As BExDimension)
        AddMenuItemCaption(BExAddInTexts.Goto, BExEntries.Jump)
        AddMenuItemJumpDocumentsData(iRequest, iRow, iColumn)
        If iInfoObject Is Nothing Then
            AddMenuItemsJump(iRequest.RecieverList, iRow, iColumn, "", True)
        Else
            AddMenuItemsJump(iRequest.RecieverList, iRow, iColumn, iInfoObject.InfoObject, True)
        End If
    End Sub

    ''' <summary>
    ''' Goto submenu for a characteristic member or attribute. Without a value, only metadata
    ''' documents are offered. With a value, a hierarchy node (iCellNodeIObjnm 0HIER_NODE) of a
    ''' plain characteristic gets no documents entry, while structures and non-empty InfoObjects get
    ''' master data documents. Receivers follow, plus the More entry when the request has dynamic
    ''' receivers.
    ''' </summary>
    Protected Sub BuildMenuRecieverList(ByVal iRequest As BExRequest, ByVal iRow As Integer, ByVal iColumn As Integer, _
                                        ByVal iInfoObject As String, ByVal iChavl As String, ByVal iMasterData As Boolean, _
                                        Optional ByVal iCellNodeIObjnm As String = Nothing, Optional ByVal iAttributeCaption As String = Nothing)
        AddMenuItemCaption(BExAddInTexts.Goto, BExEntries.Jump)
        If iChavl = "" Then
            AddMenuItemJumpDocumentsMetaData(iRequest.Dimensions(iInfoObject), iAttributeCaption)
        Else
            If Not iRequest.Dimensions(iInfoObject).IsStructure AndAlso iCellNodeIObjnm = "0HIER_NODE" Then
            ElseIf iRequest.Dimensions(iInfoObject).IsStructure OrElse (iInfoObject <> "" AndAlso iChavl <> "") Then
                AddMenuItemJumpDocumentsMasterData1(iRequest.Dimensions(iInfoObject), iChavl)
            End If
        End If

        AddMenuItemsJump(iRequest.RecieverList, iRow, iColumn, iInfoObject, True)
        If iRequest.State.HasDynamicRecievers Then
            AddMenuItemJumpMore(iRow, iColumn, iInfoObject)
        End If
    End Sub

    ''' <summary>
    ''' Flat menu of dynamic receivers only: no caption, no documents entry, and receiver entries at
    ''' top level.
    ''' </summary>
    Protected Sub BuildMenuRecieverList(ByVal iRow As Integer, ByVal iColumn As Integer, ByVal iInfoObject As String, ByVal iDynReceivers As BExRecieverList)
        AddMenuItemsJump(iDynReceivers, iRow, iColumn, iInfoObject, False)
    End Sub

    ''' <summary>
    ''' Four sort entries (text and key, each ascending and descending) under a trimmed caption
    ''' controlled by SortSimple visibility.
    ''' </summary>
    Protected Sub BuildMenuSort(ByVal iDimension As BExDimension)
        If AddMenuItemCaption(Trim(BExAddInTexts.Sort(iDimension.Text)), BExEntries.SortSimple) Then
            AddMenuItemSort(iDimension, BExDimension.BExSortType.cSortText, BExDimension.BExSortDirection.cAscending, "", BExAddInTexts.SortAscendingByText)
            AddMenuItemSort(iDimension, BExDimension.BExSortType.cSortText, BExDimension.BExSortDirection.cDescending, "", BExAddInTexts.SortDescendingByText)
            AddMenuItemSort(iDimension, BExDimension.BExSortType.cSortKey, BExDimension.BExSortDirection.cAscending, "", BExAddInTexts.SortAscendingByKey)
            AddMenuItemSort(iDimension, BExDimension.BExSortType.cSortKey, BExDimension.BExSortDirection.cDescending, "", BExAddInTexts.SortDescendingByKey)
        End If
    End Sub

    ''' <summary>
    ''' The same four choices in key-first order under an untrimmed caption, controlled by
    ''' SortEnhanced.
    ''' </summary>
    Protected Sub Build1MenuSortEnhanced(ByVal iDimension As BExDimension)
        If AddMenuItemCaption(BExAddInTexts.Sort(iDimension.Text), BExEntries.SortEnhanced) Then
            AddMenuItemSort(iDimension, BExDimension.BExSortType.cSortKey, BExDimension.BExSortDirection.cAscending, "", BExAddInTexts.AscendingByKey)
            AddMenuItemSort(iDimension, BExDimension.BExSortType.cSortText, BExDimension.BExSortDirection.cAscending, "", BExAddInTexts.AscendingByText)
            AddMenuItemSort(iDimension, BExDimension.BExSortType.cSortKey, BExDimension.BExSortDirection.cDescending, "", BExAddInTexts.DescendingByKey)
            AddMenuItemSort(iDimension, BExDimension.BExSortType.cSortText, BExDimension.BExSortDirection.cDescending, "", BExAddInTexts.DescendingByText)
        End If
    End Sub

    ''' <summary>
    ''' Key figure sorting passes the member's ElementUID as the sort object, and the caption is the
    ''' trimmed sort text without a dimension name.
    ''' </summary>
    Protected Sub BuildMenuSortKeyFigure(ByVal iDimension As BExDimension, ByVal iMember As BExMember)
        If AddMenuItemCaption(Trim(BExAddInTexts.Sort("")), BExEntries.SortSimple) Then
            AddMenuItemSort(iDimension, BExDimension.BExSortType.cSortKeyFigure, BExDimension.BExSortDirection.cAscending, iMember.ElementUID, BExAddInTexts.SortAscending)
            AddMenuItemSort(iDimension, BExDimension.BExSortType.cSortKeyFigure, BExDimension.BExSortDirection.cDescending, iMember.ElementUID, BExAddInTexts.SortDescending)
        End If
    End Sub

    ''' <summary>
    ''' Planning entries for an online, input-ready request. Pending changes add check values and
    ''' reset Excel values. Save is hidden only when there is no pending change, the
    ''' BUFFER_CONTAINS_DATA server flag is set and the application buffer is empty. Reset values
    ''' additionally needs the flag unset or the buffer filled. A separator precedes the save group
    ''' only if the pending group added none, and a closing separator follows once any entry was
    ''' added.
    ''' </summary>
    Protected Sub BuildMenuPlanning()
        Dim vSeparatorNeeded As Boolean
        Dim vEntryAdded As Boolean

        If Item.DataProvider.Request.State.IsOnline AndAlso Item.DataProvider.Request.State.Input = BExState.BExInputMode.cInputReady Then
            vSeparatorNeeded = True
            If Item.DataProvider.ChangeLog.PendingChange Then
                vSeparatorNeeded = False
                AddSeparator()
                AddMenuItemCheckValues(Item.DataProvider)
                AddMenuItemResetExcelValues(Item.DataProvider)
                vEntryAdded = True
            End If

            If Not (Not Item.DataProvider.ChangeLog.PendingChange AndAlso BExUtil.CheckServerFlag("BUFFER_CONTAINS_DATA", "X", True)) _
                OrElse Item.Application.BufferContainsData Then
                If vSeparatorNeeded Then AddSeparator()
                AddMenuItemSubmitValues(Item.Application)
                If Not BExUtil.CheckServerFlag("BUFFER_CONTAINS_DATA", "X", True) OrElse Item.Application.BufferContainsData Then
                    AddMenuItemResetValues(Item.Application)
                End If
                vEntryAdded = True
            End If

            If vEntryAdded Then AddSeparator()
        End If
    End Sub

    ''' <summary>
    ''' Hook for subclasses. Returning False stops ShowContextMenu after the menu has been built but
    ''' before it is shown.
    ''' </summary>
    Public Overridable Function CheckSelection(ByVal iAreas As Object) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Only Never hides an entry; any other value counts as visible.
    ''' </summary>
    Private Function CheckVisibility(ByVal iVisibility As BExMenuItem.BExVisibility) As Boolean
        If iVisibility = BExMenuItem.BExVisibility.Never Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Empties both the entry definitions and the Windows Forms items before a new build.
    ''' </summary>
    Protected Sub Clear()
        pMenuDefList.Clear()
        Me.MenuItems.Clear()
    End Sub
#End Region

#Region "Build Menu for Areas"
    ''' <summary>
    ''' Keys for Item.Item, which supplies each entry's configured visibility, and for the Text
    ''' property.
    ''' </summary>
    Public Enum BExEntries
        Back
        BackToStart
        ChangeException
        CheckValue
        CreateException
        CreateCondition
        CurrentConditions
        CurrencyConversion
        DeleteException
        DisplaySuccess
        DisplayException
        DisplayInformation
        DisplayWarnings
        DoNotDisplaySuccess
        DoNotDisplayInformation
        DoNotDisplayWarnings
        DrillDown
        DrillAcross
        FilterAndDrillDown
        Exchange
        Jump
        KeepFilter
        KeepFilterOnAxis
        Properties
        QueryProperties
        RemoveDrillDown
        RemoveFilter
        SelectFilterValue
        Separator
        SortSimple
        SortEnhanced
        SubmitValues
        SwapAxes
        ToggleConditionState
        ToggleExceptionState
        ExpandToLevel
        ExpandToUhry
    End Enum

    Public Enum BExVisibility
        Always
        Never
    End Enum

    Public Enum CellType
        All ' No Specific
        Attribute
        Caption
        Characteristic
        Data
        [Error]
        [Structure]
        Form
    End Enum

    Public Enum Position As Integer
        Bottom
        Top
    End Enum

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Create an instance of the BExItemContextMenu
    ''' </summary><remarks>
    ''' </remarks>
    ''' <param name="iItem">the BexExcelItem for which the data is created</param>
    ''' <param name="iHandle">Window Handle of the parent Window</param>
    Friend Sub New(ByVal iItem As BExExcelItem, ByVal iHandle As Integer)
        ' Only the item and a fresh definition list are set up here.
        pItem = iItem
        pMenuDefList = New ArrayList


    End Sub
#End Region


#Region "Build Areas"

#Region "Create an menu from it"
    ''' <summary>
    ''' Turns the flat definition list into nested menus. A table maps each level number to its
    ''' collection, starting with the first entry's level bound to the top-level items. When the
    ''' level changes to one not yet in the table, that level is bound to the submenu of the entry
    ''' added just before, which is the caption. Each added entry is also registered under its
    ''' BExMenuId in pMenuDic.
    ''' </summary>
    Private Sub CreateMenu()
        Dim vConMenuItem As BExMenuItem
        Dim vMenuItemCollection As Menu.MenuItemCollection
        Dim vMenuItemCollectionSub As Menu.MenuItemCollection = Nothing

        Dim vBExMenuItem As BExMenuItem
        Dim vLevel As Integer

        Dim vMenuItemCollectionHash As New Hashtable


        If pMenuDefList.Count > 0 Then
            vConMenuItem = _
                 pMenuDefList(0)
            vLevel = vConMenuItem.Level
            vMenuItemCollection = Me.MenuItems()
            vMenuItemCollectionHash.Add(vLevel, vMenuItemCollection)

            For Each vBExMenuItem In pMenuDefList

                ' Example: entries at levels 0, 0 (caption), 3, 3, 0 put both level 3 entries
                ' under the caption. The last entry returns to the top level because level 0 is
                ' already in the table.
                If vBExMenuItem.Level <> vLevel Then
                    vMenuItemCollection = vMenuItemCollectionHash(vBExMenuItem.Level)
                    If vMenuItemCollection Is Nothing Then
                        vMenuItemCollectionHash.Add(vBExMenuItem.Level, vMenuItemCollectionSub)
                        vMenuItemCollection = vMenuItemCollectionSub
                    End If


                    vMenuItemCollection.Add(vBExMenuItem)
                    pMenuDic.Add(vBExMenuItem.BExMenuId, vBExMenuItem)
                    vMenuItemCollectionSub = vBExMenuItem.MenuItems

                    vLevel = vBExMenuItem.Level

                Else

                    vMenuItemCollection.Add(vBExMenuItem)
                    pMenuDic.Add(vBExMenuItem.BExMenuId, vBExMenuItem)
                    vMenuItemCollectionSub = vBExMenuItem.MenuItems
                End If
            Next

        End If
    End Sub 'CreateMenu
#End Region



    ' Extract all selected values (column members, row members, none (0)) into a sorted list
    ' Use an offset of -1 in order to filter out key figure selection
    Private Function ExtractSortedValues(ByVal iAreas As Object) As SortedList

        Dim vSelectionItem As Object
        Dim vColumn, vRow As Integer
        Dim vSorIndexString As String
        Dim vSortedValues As New SortedList
        Dim vSymbol As BExSymbol

        For Each vSelectionItem In iAreas
            Dim vCoordinate As Point
            vCoordinate = Item.GetItemCoordinates(vSelectionItem.Column, vSelectionItem.Row)
            For vColumn = vCoordinate.X To vCoordinate.X + vSelectionItem.columns.count - 1
                For vRow = vCoordinate.Y To vCoordinate.Y + vSelectionItem.rows.count - 1
                    ' Column-axis symbols contribute Y - 1 and row-axis symbols X - 1; other
                    ' symbols are ignored.
                    vSymbol = Me.Item.DataProvider.Result.Symbols(vColumn, vRow)
                    If vSymbol IsNot Nothing Then
                        If vSymbol.Axis = BExDimension.BExAxis.cAxisColumns Then
                            vSorIndexString = CStr(vSymbol.Y - 1)
                            ' make each value unique in list: do not add it twice
                            If vSortedValues(-CDbl(vSorIndexString)) Is Nothing Then
                                vSortedValues.Add(-CDbl(vSorIndexString), vSorIndexString)
                            End If
                        ElseIf vSymbol.Axis = BExDimension.BExAxis.cAxisRows Then
                            vSorIndexString = CStr(vSymbol.X - 1)
                            ' make each value unique in list: do not add it twice
                            If vSortedValues(-CDbl(vSorIndexString)) Is Nothing Then
                                vSortedValues.Add(-CDbl(vSorIndexString), vSorIndexString)
                            End If
                        End If
                    End If
                Next
            Next
        Next 'iAreas
        Return vSortedValues
    End Function


#End Region

#Region "Execute the command"

    ''' <summary>
    ''' Builds the menu and shows it modally at the given position with Excel's main window as
    ''' owner. It returns the executer of the chosen entry, or Nothing when the menu was dismissed
    ''' or the id is not in pMenuDic.
    ''' </summary>
    Private Function GetCmd(ByVal iPosX As Integer, ByVal iPosY As Integer) As BExThreads.BExExecuter
        Dim vContextMenuHandle As IntPtr
        Dim vWindowHandle As Integer
        Dim vReturnCommand As Integer
        Dim vCommandOption As Integer
        Dim vMenuItem As BExMenuItem

        CreateMenu()

        vContextMenuHandle = Me.Handle
        ' Mono's Forms keeps no native menu (Handle 0): it is built from the entries, as Windows Forms does.
        If vContextMenuHandle = IntPtr.Zero Then vContextMenuHandle = New IntPtr(CreateNativeMenu(Me.MenuItems))
        Try
            ' BExConnect.HWND is tried first. On a COM or missing member error, the Excel main
            ' window (class XLMAIN) is looked up by the application caption; any other error is
            ' rethrown wrapped.
            vWindowHandle = BExConnect.HWND
        Catch ex As System.Runtime.InteropServices.COMException
            vWindowHandle = FindWindow("XLMAIN", BExConnect.ExcelApplication.Caption)
        Catch ex As MissingMemberException
            vWindowHandle = FindWindow("XLMAIN", BExConnect.ExcelApplication.Caption)
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try

        vCommandOption = TPM_RETURNCMD Or TPM_NONOTIFY
        BExConnect.Cursor = BExConnect.MousePointer.Default
        ' Blocks until the user picks an entry or closes the menu. With TPM_RETURNCMD the result
        ' is the picked entry's id, or 0 when nothing was picked.
        vReturnCommand = TrackPopupMenu(vContextMenuHandle.ToInt32, _
                                        vCommandOption, _
                                        iPosX, _
                                        iPosY, _
                                        0, _
                                        vWindowHandle, _
                                        0)

        If vReturnCommand >= 0 Then
            If pMenuDic.Contains(vReturnCommand) Then
                vMenuItem = pMenuDic(vReturnCommand)
                Return vMenuItem.Command
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Win32 lookup of a top-level window by class name and title. It returns the window handle, or
    ''' 0 when no window matches.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="FindWindow")>
    Public Shared Function FindWindow(ByVal strClassName As String, _
                                      ByVal strWindowName As String) As Integer
    End Function

    ''' <summary>
    ''' Win32 declaration with all handles as 32-bit integers, matching how GetCmd passes them.
    ''' </summary>
    Private Declare Function TrackPopupMenu Lib "user32.dll" (ByVal hMenu As Int32, ByVal uFlags As Int32,
ByVal x As Int32, ByVal y As Int32, ByVal nReserved As Int32, ByVal hwnd As Int32, ByVal prcRect As Int32) As Int32

    ''' <summary>
    ''' A native popup menu of the entries, each under its BExMenuId, a submenu for an entry with
    ''' entries of its own.
    ''' </summary>
    Private Shared Function CreateNativeMenu(ByVal iMenuItems As Menu.MenuItemCollection) As Int32
        ' Recursive. A parent entry is appended as a popup with the handle of its own native
        ' submenu, and a leaf is appended as a string item under its BExMenuId. TrackPopupMenu
        ' therefore returns the same ids that CreateMenu put into pMenuDic.
        Dim vMenuHandle As Int32 = CreatePopupMenu()
        For Each vMenuItem As BExMenuItem In iMenuItems
            AppendMenu(vMenuHandle, If(vMenuItem.IsParent, MF_POPUP, MF_STRING), If(vMenuItem.IsParent, CreateNativeMenu(vMenuItem.MenuItems), vMenuItem.BExMenuId), vMenuItem.Text)
        Next
        Return vMenuHandle
    End Function

    Private Declare Function CreatePopupMenu Lib "user32.dll" () As Int32
    ''' <summary>
    ''' ANSI variant of AppendMenu, so labels are passed as ANSI strings.
    ''' </summary>
    Private Declare Function AppendMenu Lib "user32.dll" Alias "AppendMenuA" (ByVal hMenu As Int32, ByVal uFlags As Int32, ByVal uIDNewItem As Int32, ByVal lpNewItem As String) As Int32
#End Region

#Region "SelectionDialog"


    ''' <summary>
    ''' Collects distinct filter descriptions for the selected cells inside this item's range;
    ''' ranges not inside it are ignored. Each cell's grid value is resolved against the dimension's
    ''' members, and when ResolveKey does not report cPosFiltered, the raw cell value becomes Value.
    ''' Node name and an including sign are set per cell. A description equal to one already
    ''' collected is not added again.
    ''' </summary>
    Protected Friend Function GetSelectedValues(ByVal iDimension As BExDimension, ByVal iAreas As Object) As BExFilters.BexFilterDescription()
        Dim vSelectedValues As New ArrayList
        Dim vSelectionItem As Object
        Dim vCoordinate As Point
        Dim vColumn As Integer
        Dim vRow As Integer
        Dim vRangeIntersection As Object
        Dim vCell As Point
        Dim vFilterDescription As New BExFilters.BexFilterDescription


        vRangeIntersection = pItem.Range

        For Each vSelectionItem In iAreas

            If BExExcelItem.IsSubSet(vRangeIntersection, vSelectionItem) Then
                vCoordinate = Item.GetItemCoordinates(vSelectionItem.Column, vSelectionItem.Row)
                ' The loops visit every cell of the range in item coordinates: a 2-column, 3-row
                ' range starting at (4,1) covers columns 4 to 5 and rows 1 to 3.
                For vColumn = vCoordinate.X To vCoordinate.X + vSelectionItem.columns.count - 1
                    For vRow = vCoordinate.Y To vCoordinate.Y + vSelectionItem.rows.count - 1
                        vCell.X = vColumn
                        vCell.Y = vRow
                        If Not iDimension.CharacteristicMembers.ResolveKey( _
                            Item.DataProvider.Result.Grid.CellValue(vCell), vFilterDescription.Value) = _
                                BExCharacteristicMembers.BExLookUp.cPosFiltered Then

                            vFilterDescription.Value = Item.DataProvider.Result.Grid.CellValue(vCell)
                        End If
                        vFilterDescription.NodeName = _
                                       Item.DataProvider.Result.Grid.CellNodeIObjnm(vCell.X, vCell.Y)
                        vFilterDescription.Sign = BExFilters.BExSign.cIncluding
                        If Not vSelectedValues.Contains(vFilterDescription) Then
                            'nur Memberzuordnung
                            vSelectedValues.Add(vFilterDescription)
                        End If
                    Next
                Next
            End If
        Next
        Return CType(vSelectedValues.ToArray(GetType(BExFilters.BexFilterDescription)), BExFilters.BexFilterDescription())
    End Function

#End Region

#Region "Actions"
    ''' <summary>
    ''' Creates one SetDrillState delegate per sorted value and target data provider, each bound to
    ''' that provider's dimension named iInfoObjectName; two values and three providers give six
    ''' delegates. All of them go to BExThreads.Process in a single call with iHierarchyExpand.
    ''' vMemberIndex is declared outside the loop, so Process receives the last value enumerated, or
    ''' an empty string for an empty list.
    ''' </summary>
    Private Sub SetDrillState(ByVal iInfoObjectName As String, ByVal iSortedValues As SortedList, ByVal iHierarchyExpand As String)
        Dim vMemberIndex As String = ""
        Dim vDataProvider As BExDataProvider

        Dim vDrillStateActions As New ArrayList

        For Each vMemberIndex In iSortedValues.Values
            For Each vDataProvider In Item.TargetDataProviders
                Dim vDimension As BExDimension = vDataProvider.Request.Dimensions(iInfoObjectName)
                vDrillStateActions.Add(New BExThreads.SetDrillState(AddressOf vDimension.SetDrillState))
            Next
        Next

        Dim vActions() As BExThreads.SetDrillState = CType(vDrillStateActions.ToArray(GetType(BExThreads.SetDrillState)), BExThreads.SetDrillState())
        ' Perform the drill state changes.
        BExThreads.Process(vActions, vMemberIndex, iHierarchyExpand)

    End Sub
#End Region

#Region "Show Context Menu (for Form Area)"

    ''' <summary>
    ''' Show the context menu for selected areas (form area)
    ''' </summary> <remarks>
    ''' </remarks>
    ''' <param name="iAreas"> </param>
    ''' <param name="iPosX">X coordinate relative to Excel Window</param>
    ''' <param name="iPosY">Y coordinate relative to Excel Window</param>
    Friend Function ShowContextMenu(ByVal iAreas As Object, ByVal iPosX As Integer, ByVal iPosY As Integer) As Boolean
        ' Clears the menu, fills it through the overridable BuildMenu and asks CheckSelection
        ' before showing it. The chosen command then runs with a wait cursor and screen updating
        ' switched on.
        Dim vUiUpdate As Boolean
        Dim vCommand As BExThreads.BExExecuter
        Dim vOldScreenUpdating As Boolean

        ' Empty context menu
        Clear()

        ' Switch screen updating off to avoid GUI problems on right-to-left sheets with Excel 15

        If BExConnect.ExcelApplication.version >= 15 AndAlso Item.Worksheet.DisplayRightToLeft Then
            vOldScreenUpdating = BExConnect.ExcelApplication.ScreenUpdating
            BExConnect.ExcelApplication.ScreenUpdating = False
        End If

        ' Fill context menu
        BuildMenu(iAreas)

        ' Switch screen updating to the previous state
        If BExConnect.ExcelApplication.version >= 15 AndAlso Item.Worksheet.DisplayRightToLeft Then
            BExConnect.ExcelApplication.ScreenUpdating = vOldScreenUpdating
        End If

        ' Reset so the next build does not start with a separator.
        pEntryExist = False

        If Not CheckSelection(iAreas) Then Return False

        ' Display context menu and wait for user click
        vCommand = Me.GetCmd(iPosX, iPosY)

        If vCommand IsNot Nothing Then

            BExConnect.Cursor = BExConnect.MousePointer.Wait
            ' Screen updating is forced on before the command runs, whatever state was restored
            ' above.
            BExConnect.ExcelApplication.ScreenUpdating = True
            ExecuteUserInteraction(vCommand)

        End If

        Return vUiUpdate
    End Function

    ''' <summary>
    ''' Same flow for the dynamic receiver list only. Screen updating is not touched here, and
    ''' pEntryExist is not reset afterwards.
    ''' </summary>
    Friend Function ShowDynRRIContextMenu(ByVal iPosX As Integer, ByVal iPosY As Integer, _
                                             ByVal iRow As Integer, ByVal iColumn As Integer, _
                                             ByVal iInfoObject As String, _
                                             ByVal iDynReceivers As BExRecieverList) As Boolean

        Dim vUiUpdate As Boolean
        Dim vCommand As BExThreads.BExExecuter

        ' Empty context menu
        Me.Clear()

        ' Fill with dynamic RRIs
        BuildMenuRecieverList(iRow, iColumn, iInfoObject, iDynReceivers)

        ' Display context menu and wait for user click
        vCommand = Me.GetCmd(iPosX, iPosY)

        If vCommand IsNot Nothing Then

            BExConnect.Cursor = BExConnect.MousePointer.Wait
            Me.ExecuteUserInteraction(vCommand)

        End If
        Return vUiUpdate
    End Function

    ''' <summary>
    ''' Show the context menu for selected areas (design mode)
    ''' </summary> <remarks>
    ''' </remarks>
    ''' <param name="iAreas"> </param>
    ''' <param name="iPosX">X coordinate relative to Excel Window</param>
    ''' <param name="iPosY">Y coordinate relative to Excel Window</param>
    Friend Function ShowDesignContextMenu(ByVal iAreas As Object, ByVal iPosX As Integer, ByVal iPosY As Integer) As Boolean
        ' Design-mode menu with only the delete and properties entries. Screen updating is
        ' switched on before the menu appears.
        Dim vUiUpdate As Boolean
        Dim vCommand As BExThreads.BExExecuter
        Dim vCoordinate As Point

        vCoordinate = Item.GetItemCoordinates(iAreas.item(1).Column, iAreas.item(1).Row)

        ' Empty context menu
        Me.Clear()

        ' Fill context menu
        AddMenuItemDeleteItem()
        AddMenuItemProperties()
        pEntryExist = False

        BExConnect.ExcelApplication.ScreenUpdating = True
        ' Display context menu and wait for user click
        vCommand = Me.GetCmd(iPosX, iPosY)

        If vCommand IsNot Nothing Then
            Me.ExecuteUserInteraction(vCommand)
        End If

        Return vUiUpdate
    End Function

    ''' <summary>
    ''' A command flagged for the user interaction thread is executed as is. Any other command is
    ''' wrapped in ProcessExecuteAndRenderExecuter with the application, and only a
    ''' single-data-provider refresh also passes the item's data provider. Both paths call
    ''' BExThreads.Execute with True, True.
    ''' </summary>
    Private Sub ExecuteUserInteraction(ByVal iCommand As BExThreads.BExExecuter)
        Dim vCommand As BExThreads.BExExecuter
        vCommand = iCommand
        If vCommand.UserInteractionThread Then
            BExThreads.Execute(vCommand, True, True)
        Else
            If TypeOf vCommand Is BExThreads.ProcessDataProviderRefreshExecuter Then
                BExThreads.Execute(New BExThreads.ProcessExecuteAndRenderExecuter(Item.Application, vCommand, Item.DataProvider), _
                 True, True)
            Else
                BExThreads.Execute(New BExThreads.ProcessExecuteAndRenderExecuter(Item.Application, vCommand, Nothing), _
                    True, True)
            End If
        End If
    End Sub

#End Region

#Region "Nested Classes"
    ''' <summary>
    ''' Deletes a local formula member, then refreshes frontend data and renders the whole
    ''' application.
    ''' </summary>
    Private Class LocalFormulaDeletor
        Inherits BExThreads.BExExecuter

        Private pMember As BExMember

        Friend Sub New(ByVal iMember As BExMember)
            MyBase.New()
            pMember = iMember
        End Sub

        Public Overrides Sub Execute()
            Dim vApplication As BExApplication
            ' The application is read through the member before Delete runs.
            vApplication = pMember.Members.Dimension.Request.DataProvider.Application
            pMember.Delete()
            vApplication.FrontendUpdate(False, False, Nothing)
            vApplication.Render(Nothing, BExApplication.BExRenderMode.cRenderAll, Nothing)
        End Sub

    End Class

    ''' <summary>
    ''' Saves the current view under a new id and opens a server URL that runs the explain help
    ''' service for one data cell.
    ''' </summary>
    Private Class ExplainKeyfigure
        Inherits BExThreads.BExExecuter

        Private pDataProvider As BExDataProvider
        Private pCoordinate As Point

        Friend Sub New(ByVal iDataProvider As BExDataProvider, ByVal iCoordinate As Point)
            MyBase.New()
            pDataProvider = iDataProvider
            pCoordinate = iCoordinate
        End Sub

        Public Overrides Sub Execute()

            Dim vDataProviderId As String
            ' The new id is EXP_ followed by a GUID from BExGUID.GetGuid25. The view is saved from
            ' the query description under that id.
            Dim vNewDataProviderIDDestination As String = "EXP_" & BExGUID.GetGuid25()
            Dim vURL As String
            Dim vErrorCode% = -1, vErrorText$ = ""
            Dim vErrORec As Communication.RSWAD.BICS_PROV_T_MESSAGE = Nothing
            Dim vErrEx As Exception = Nothing

            vDataProviderId = pDataProvider.Request.Properties.QueryDescription
            pDataProvider.SaveView(vNewDataProviderIDDestination, vDataProviderId, False, True)

            ' CMD_1 carries a nested command. %3d and %26 are the URL encodings of = and &, so the
            ' server receives
            ' CMD=PROCESS_HELP_WINDOW&DATA_COLUMN=...&DATA_PROVIDER=DP&DATA_ROW=...&HELP_SERVICE=EXPLAIN_KYF
            ' as one parameter value.
            vURL = "cmd=LDOC" _
                   & "&DATA_PROVIDER_ID=" & vNewDataProviderIDDestination _
                   & "&ENABLE_OPEN_WINDOW=" _
                   & "&TEMPLATE_ID=" & "0ADHOC" _
                   & "&CMD_1=" & "CMD%3dPROCESS_HELP_WINDOW" _
                   & "%26" & "DATA_COLUMN%3d" & pCoordinate.X.ToString() _
                   & "%26" & "DATA_PROVIDER%3dDP" _
                   & "%26" & "DATA_ROW%3d" & pCoordinate.Y.ToString() _
                   & "%26" & "HELP_SERVICE%3dEXPLAIN_KYF"

            ' ConstructURL3x turns the command string into the full URL; an empty result means
            ' nothing is opened.
            vURL = Communication.BExURLServices.ConstructURL3x(Communication.UrlService.cDefault, _
                                                 vURL, _
                                                 vErrorCode, _
                                                 vErrorText, _
                                                 vErrORec, _
                                                 vErrEx)

            Trace.WriteLine("BextemContextMenu -> ExplainKeyfigure ->Execute -> Url is " & vURL)

            Try
                If vURL <> "" Then
                    ' Process.Start opens the URL with the system's default handler. A
                    ' Win32Exception from that call is only traced.
                    Process.Start(vURL)
                End If
            Catch ex As System.ComponentModel.Win32Exception
                Trace.WriteLine("ExplainKeyfigure.Execute: " & ex.Message)
            End Try

        End Sub
    End Class
#End Region
End Class

#End Region
