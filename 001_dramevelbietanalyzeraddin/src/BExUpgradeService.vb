' Converts a 3.x workbook, whose query metadata sits in the hidden sheets SAPBEXqueries and
' SAPBEXfilters, into a deserialized page of data providers, items, variables and properties.
' GetDeserPageFromHiddenSheets drives the run. It binds the Excel application, reads the registry
' flags and walks the query rows of the repository sheet. For each row it fills a data provider
' through the table readers, which all go through ReadTableFromIndex. Table entries are tied to a
' query by a query number equal to the query's sheet row less three. Registry flags and the
' current query's identifiers are kept in shared fields, so the flags must be read before grid
' items are built. Afterwards the old add-in icons are deleted and both hidden sheets are renamed.
Option Strict Off
Option Explicit On

Imports TRACE = System.Diagnostics.Trace
Imports System.Environment
Imports System.Runtime.InteropServices
Imports System.Collections
Imports System.Windows.Forms
Imports System.Drawing
Imports dramevel.bi.et.analyzer.api.variables
Imports dramevel.bi.et.analyzer.api
Partial Public Class BExUpgradeService

#Region "Constants"

    ''' <summary>
    ''' Hidden sheets written by the 3.x add-in; both are looked up by these names and renamed with
    ''' a Defunct suffix at the end of the upgrade.
    ''' </summary>
    Private Const psOldRepositorysheet = "SAPBEXqueries"
    Private Const psOldfiltersheet = "SAPBEXfilters"
    ''' <summary>
    ''' First data row on the hidden sheets, used both when scanning query rows and when scanning
    ''' table entries; rows above it are never read.
    ''' </summary>
    Private Const psRowOffset = 4
    ''' <summary>
    ''' Start columns of the tables: dimension, member, attribute, cell, variable and property
    ''' tables are read from the repository sheet, and the drill, condition and factor offsets
    ''' further down are read from the filter sheet.
    ''' </summary>
    Private Const pSDimOffset = 32
    Private Const psMemOffset = 92
    ''' <summary>
    ''' Unlike the table offsets, this and psReferenceView are columns in the query's own row, read
    ''' as flags by ReadChangedQueryPropertiesFromIndex.
    ''' </summary>
    Private Const psRefreshOnOpenOffset = 21
    Private Const psAtrOffset = 112
    Private Const psCelOffset = 132
    Private Const psHryTypesOffset = 152
    Private Const psVarOffset = 182
    Private Const psProperties = 232
    Private Const psReferenceView = 24
    Private Const psDrillOffset = 102
    Private Const psConOffset = 157
    Private Const psFacOffset = 207
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Overwritten for each query row during the scan; after a run they hold the values of the last
    ''' query read.
    ''' </summary>
    Private Shared pDataProviderGenuniid, pDataProviderInfocube, pDataProviderInfocubeText As String
#End Region

#Region "Registry Settings for Upgrade"
    ''' <summary>
    ''' Set by ReadRegistryFlags at the start of each upgrade; if reading fails part way, the
    ''' remaining flags keep what they held before. pApplyGridFormatOnUpgrade drives the FORMAT
    ''' property of grid items.
    ''' </summary>
    Private Shared pApplyGridFormatOnUpgrade As Boolean
    Private Shared pApplyNavPaneFormatOnUpgrade As Boolean
    Private Shared pMergeTextElementsOnUpgrade As Boolean
    Private Shared pMergeNavPanesOnUpgrade As Boolean
    Private Shared pOrderNavPaneItemsOnUpgrade As Boolean

	 ''' <summary>
	 ''' Read from the registry on every access rather than cached; an absent, empty or
	 ''' unconvertible value gives False.
	 ''' </summary>
	 Public Shared ReadOnly Property AllowMassMigration() As Boolean
	 Get
		 Return ReadBoolFromRegistry("AllowMassMigration", False)
    End Get
    End Property

	''' <summary>
	''' Binds pExcelApplication to the active workbook; it has to run before any render message is
	''' added, since every message goes through it.
	''' </summary>
	Private Shared Sub InitializeExcelApplication()
		Trace.WriteLine("BExUpgradeService.InitializeApplication")
        pExcelApplication = BExExcelApplication.BExApplication(BExConnect.ActiveWorkbookName)
	End Sub

	''' <summary>
	''' With no usable registry value, grid formatting defaults to on and the navigation pane and
	''' merge options default to off.
	''' </summary>
	Private Shared Sub ReadRegistryFlags()
		Trace.WriteLine("BExUpgradeService.ReadRegistryFlags")
        Try
            pApplyGridFormatOnUpgrade = ReadBoolFromRegistry("ApplyGridFormatOnUpgrade", True)
            pApplyNavPaneFormatOnUpgrade = ReadBoolFromRegistry("ApplyNavPaneFormatOnUpgrade", False)
            pMergeTextElementsOnUpgrade = ReadBoolFromRegistry("MergeTextElementsOnUpgrade", False)
            pMergeNavPanesOnUpgrade = ReadBoolFromRegistry("MergeNavPanesOnUpgrade", False)
            pOrderNavPaneItemsOnUpgrade = ReadBoolFromRegistry("OrderNavPaneItemsOnUpgrade", False)
        Catch ex As Exception
            Trace.WriteLine("Error Reading Registry Settings")
        End Try
    End Sub

	''' <summary>
	''' CBool accepts True/False text and numeric strings, so "1" gives True and "0" gives False;
	''' other text such as "yes" throws and falls back to iDefault.
	''' </summary>
	Private Shared Function ReadBoolFromRegistry(ByVal iKey As String, ByVal iDefault As Boolean) As Boolean
		Dim lValue As String = BExConnect.RegistryGet(iKey)

        If (lValue Is Nothing OrElse lValue = "") Then
            Return iDefault
        Else
            Try
                Return CBool(lValue)
            Catch e As Exception
                Return iDefault
            End Try
        End If
	End Function

	''' <summary>
	''' Reads the 3.x repository and filter sheets of a workbook and builds the deserialized page from them
	''' </summary>
	''' <param name="iWorkbook">3.x Workbook to be upgraded</param>
	''' <returns>the deserialized page of the upgraded workbook</returns>
	'''
	Friend Shared Function GetDeserPageFromHiddenSheets(ByVal iWorkbook As Object) As BExDeSer_Page
		Dim lRepositorySheet As Object = Nothing
		Dim lFilterSheet As Object = Nothing
		' Query rows start at the same first data row as the tables, so the query in row 4 gets
		' query number 1, data provider name DP_4 and handle 0004.
		Dim rowIndex As Integer = pSRowOffset
		Dim lItems As New ArrayList
		Dim lGridItems As New ArrayList
		Dim lAllItems As New ArrayList
		Dim lVariableContainer As New BExDeSer_VariableContainer
		Dim lDataProvider As New BExDeSer_DataProvider
		Dim lQueryName As String
		Dim lWorkbook_created As Boolean = False
		' Starts True and is combined with each query's refresh-on-open flag in turn during the
		' scan.
		Dim lFirstQuery As Boolean = True
		Dim lVariableDef As New ArrayList
		Dim lVariableVal As New ArrayList
		Dim lQueryHandle As String
		' Collects one "DP_<row>|<handle>" entry per query, passed to GetWorkbookProperties after
		' the scan.
		Dim lItemsForWBProp As New ArrayList
		TRACE.WriteLine("BExUpgradeService.GetDeserPageFromHiddenSheets: Begin Upgrade of Workbook: " & iWorkbook.Name)
		' 1. Preparations Start
        	InitializeExcelApplication()
		ReadRegistryFlags()
		'
		' 2. Read sheets SAPBEXqueries and SAPBEXfilters
		'
		Trace.WriteLine("BExUpgradeService.GetDeserPageFromHiddenSheets: Read Repository and Filter Sheet")
		' A missing filter sheet leaves lFilterSheet as Nothing, which the scan handles by giving
		' empty drill, condition and factor tables.
		Try
			lRepositorySheet = iWorkbook.Sheets(psOldRepositorysheet)
			lFilterSheet = iWorkbook.Sheets(psOldfiltersheet)
		Catch comex As COMException
			pExcelApplication.Messages.AddRenderMessage("Problems while Upgrading the Workbook :  Workbook may not be a valid one", BExMessage.MessageType.BExError, "BExUpgradeService : GetDeserPageFromHiddenSheets", "118")
		Catch e As Exception
			Trace.WriteLine("Exception occurred while reading Repository and Filter Sheet of the Workbook")
			Trace.WriteLine(e.Message)
			Trace.WriteLine(e.StackTrace)
		End Try
		' The page is created before the scan, but its arrays are only set once every query row
		' has been read.
		GetDeserPageFromHiddenSheets = New BExDeSer_Page
		' 3.1 Workbook found... convert 3.x to 7.x
		'
		Trace.WriteLine("-----------------------------------------------------------------")
		Trace.WriteLine("Upgrade Service Called: Workbook - " & iWorkbook.Name)
        pExcelApplication.Messages.AddRenderMessage("3.x Workbook: " & CStr(iWorkbook.name) & " opened for Upgrade", BExMessage.MessageType.BExInfo, "BExUpgradeService : GetDeserPageFromHiddenSheets", "115", "RSR_EXCEL_RUNTIME", False, iWorkbook.Name)
		Trace.WriteLine("-----------------------------------------------------------------")
		' scan SAPBEXquery, starting with offset dimension
		'
		Do While CStr(lRepositorySheet.cells(rowIndex, 3).value) <> ""
			' Query Handle
			lQueryName = lRepositorySheet.cells(rowIndex, 6).value
			' An empty handle cell gives an empty handle, since CStr of Nothing is an empty
			' string.
			lQueryHandle = CStr(lRepositorySheet.cells(rowIndex, 16).value).Trim
			' The query itself: its GENUNIID, InfoProvider and InfoProvider text in columns 3 to 5 of its row.
			pDataProviderGenuniid = CStr(lRepositorySheet.cells(rowIndex, 3).value)
			pDataProviderInfocube = CStr(lRepositorySheet.cells(rowIndex, 4).value)
			pDataProviderInfocubeText = CStr(lRepositorySheet.cells(rowIndex, 5).value)
			Trace.WriteLine("Upgrade Query - " & lQueryName & " : Begin...")
			Trace.WriteLine("")
			Trace.WriteLine("Read tables from repository sheets")
			' A failure while reading any table is reported as a warning for this query only; the
			' data provider is still named, registered and added below with whatever was set
			' before the failure.
			Try
				'get Properties, Dimensions, Members, Attributes and Cells
				lDataProvider.Request.Properties = ReadPropertiesFromIndex(lRepositorySheet, rowIndex)
				lDataProvider.Request.Dimensions = ReadDimensionsFromIndex(lRepositorySheet, rowIndex)
				lDataProvider.Request.Members = ReadMemTableFromIndex(lRepositorySheet, rowIndex)
				lDataProvider.Request.Attributes = ReadAtrTableFromIndex(lRepositorySheet, rowIndex)
				lDataProvider.Request.Cells = ReadCelTableFromIndex(lRepositorySheet, rowIndex)
				' Without a filter sheet the three filter tables become empty typed arrays rather
				' than Nothing.
				If lFilterSheet Is Nothing Then
					Dim drill As New ArrayList
					Dim con As New ArrayList
					Dim fac As New ArrayList
					lDataProvider.Request.Drill = DirectCast(drill.ToArray(GetType(BExDeSer_Drill)), BExDeSer_Drill())
					lDataProvider.Request.Conditions = DirectCast(con.ToArray(GetType(BExDeSer_Con)), BExDeSer_Con())
					lDataProvider.Request.Factors = DirectCast(fac.ToArray(GetType(BExDeSer_Fac)), BExDeSer_Fac())
				Else
					lDataProvider.Request.Drill = ReadDrillTableFromIndex(lFilterSheet, rowIndex)
					lDataProvider.Request.Conditions = ReadConTableFromIndex(lFilterSheet, rowIndex)
					lDataProvider.Request.Factors = ReadFacTableFromIndex(lFilterSheet, rowIndex)
				End If
				' With this switch on, each data provider keeps its own variable table; otherwise
				' variables are pooled into the page-level lists shared by all queries.
				If BExUtil.isActive700_ANA_01_VAR_MESS Then
					lDataProvider.Request.Var = ReadVarTableFromIndex(lRepositorySheet, rowIndex)
				Else
					ReadCTVariablesTableFromIndex(lRepositorySheet, rowIndex, lVariableDef, lVariableVal)
				End If
				lItemsForWBProp.Add("DP_" & CStr(rowIndex) & "|" & lQueryHandle) '...for properties
				' Create Handle
				lDataProvider.Request.HANDLE = "000" & CStr(rowIndex)
				' Copy Request Param into DataProvider
				lDataProvider.GenUniID = pDataProviderGenuniid
				lDataProvider.InfoCube = pDataProviderInfocube
				lDataProvider.InfoCubeText = pDataProviderInfocubeText
				' Column 24 of the query's row: any non-zero number marks the data provider as a
				' reference query view.
				If (ReadChangedQueryPropertiesFromIndex(lRepositorySheet, rowIndex, psReferenceView)) Then
					lDataProvider.ReferenceQueryView = "X"
				Else
					lDataProvider.ReferenceQueryView = ""
				End If
				' read the refreshOnOpen property of the last query
				If lFirstQuery Then
					' Once a query has a zero flag, lFirstQuery becomes False and is never read
					' again, so it ends True only if every query read had a non-zero column 21; an
					' exception before this line leaves it unchanged.
					lFirstQuery = ReadChangedQueryPropertiesFromIndex(lRepositorySheet, rowIndex, psRefreshOnOpenOffset)
				End If
			Catch e As Exception
				Trace.WriteLine("============================ ERRORS!! ===========================")
				Trace.WriteLine("Error reading the tables from the repository sheet")
				Trace.WriteLine(e.Message)
				Trace.WriteLine(e.StackTrace)
				Trace.WriteLine("=================================================================")
                pExcelApplication.Messages.AddRenderMessage("Problems while reading Query metadata for Query : " & lQueryName, BExMessage.MessageType.BExWarning, "BExUpgradeService : GetDeserPageFromHiddenSheets", "103", "RSR_EXCEL_RUNTIME", True, lQueryName)
			End Try
			' set DataProvider Cache Name
			lDataProvider.NAME = "DP_" & CStr(rowindex)
			' Adds a workbook-level Excel name WORKBOOK_<query name> that refers to the data
			' provider name, e.g. DP_4 for the query in row 4.
			iWorkbook.Names.Add("WORKBOOK_" & lQueryName, lDataProvider.NAME)
            ' try to add cache name
            Try
                ' If the Comment member is missing or Excel rejects the value, the error is
                ' ignored and the name is kept without a comment.
                iWorkbook.Names("WORKBOOK_" & lQueryName).Comment = lDataProvider.Name
            Catch comex As COMException
            Catch e As MissingMemberException
            End Try
            'set the Items for the DataProvider
            lAllItems.AddRange(CreateItemsForDataProvider(iWorkbook, lQueryName, lDataProvider.NAME))
			'save it to array

			lItems.Add(lDataProvider)
			' The scan ends at the first row whose column 3 is empty, so an empty row stops it
			' even if further queries follow.
			rowIndex = rowIndex + 1
			Trace.WriteLine("")
			Trace.WriteLine("Query - " & lQueryName & " Upgrade Finished")
			Trace.WriteLine("")

		Loop
		' ToArray builds typed arrays, so an empty repository sheet yields empty arrays rather
		' than Nothing.
		GetDeserPageFromHiddenSheets.Items = DirectCast(lAllItems.ToArray(GetType(BExDeSer_Item)), BExDeSer_Item())
		GetDeserPageFromHiddenSheets.DataProviders = DirectCast(lItems.ToArray(GetType(BExDeSer_DataProvider)), BExDeSer_DataProvider())
		' VERSION 1 marks pages whose variables sit on the data providers; in the other mode the
		' pooled lists are copied into the container, and because ToArray copies them, clearing
		' the lists afterwards leaves the container intact.
		If BExUtil.isActive700_ANA_01_VAR_MESS Then
			GetDeserPageFromHiddenSheets.VERSION = "1"
		Else
			lVariableContainer.Definitions = DirectCast(lVariableDef.ToArray(GetType(BExDeSer_VariableDefinition)), BExDeSer_VariableDefinition())
			lVariableContainer.Values = DirectCast(lVariableVal.ToArray(GetType(BExDeSer_VariableValues)), BExDeSer_VariableValues())
			GetDeserPageFromHiddenSheets.VariableContainer = lVariableContainer
			lVariableDef.Clear()
			lVariableVal.Clear()
		End If
		' 4. Create Workbook properties and save it with the Deser Object
		lWorkbook_created = AdaptWorkbookAPIs(iWorkbook)
		' Workbook properties
		GetDeserPageFromHiddenSheets.Properties = GetWorkbookProperties(iWorkbook, lWorkbook_created, lFirstQuery, lItemsForWBProp)
		' Delete old DocStrings
		DeleteHierDocShapes(iWorkbook)
		' Rename the repository sheet.
		Try
			' After this rename, looking up the sheets by their old names fails. A failed
			' filter-sheet rename is caught on its own so the document comment is still set, while
			' a failed repository rename skips both.
			iWorkbook.Worksheets(psOldRepositorysheet).Name = psOldRepositorysheet & "Defunct"
			Try
				iWorkbook.Worksheets(psOldfiltersheet).Name = psOldfiltersheet & "Defunct"
			Catch comex As COMException
				Trace.WriteLine("Error in renaming sapbexfiltersheet")
			End Try
			iWorkbook.BuiltInDocumentProperties("Comments") = "Upgraded 3.x Workbook"
		Catch ex As Exception
			Trace.WriteLine("============================ ERRORS!! ===========================")
			Trace.WriteLine("Errors while renaming the 3.x repository sheets / adding to the Builtinproperties collection")
			Trace.WriteLine(ex.Message)
			Trace.WriteLine("=================================================================")
		End Try
		Trace.WriteLine("-----------------------------------------------------------------")
		Trace.WriteLine("Workbook Upgrade Finished")
		Trace.WriteLine("-----------------------------------------------------------------")

	End Function
#End Region

#Region "Read 3.x tables"
	''' <summary>
	''' Reads the entries of one table of the 3.x sheets that belong to the query in row iIndex. A
	''' table is a block of columns starting at iOffset, one entry a row from row psRowOffset down
	''' to the first row whose first cell is empty. The entry's fields stand in the order of the
	''' type's fields, and the column after the last field holds the query's number (its row less 3).
	''' </summary>
	Private Shared Function ReadTableFromIndex(ByVal iSheet As Object, ByVal iIndex As Integer, ByVal iOffset As Integer, ByVal iType As Type) As Array
		Dim lEntries As New ArrayList
		' Public fields of the type, filled from consecutive columns starting at iOffset; the
		' query-number column comes right after them.
		Dim lFields As Reflection.FieldInfo() = iType.GetFields()
		Dim lRow As Integer = psRowOffset
		' Scans every entry of the table, not only this query's, so entries of different queries
		' may be mixed in any row order.
		Do While CStr(iSheet.Cells(lRow, iOffset).Value) <> ""
			' Worked case: for the dimension table at column 32 and a type with 5 fields, the
			' query number is in column 37, and the query in row 5 takes only rows whose column 37
			' reads "2".
			If CStr(iSheet.Cells(lRow, iOffset + lFields.Length).Value) = CStr(iIndex - 3) Then
				Dim lEntry As Object = Activator.CreateInstance(iType)
				For i As Integer = 0 To lFields.Length - 1
					Dim lValue As Object = iSheet.Cells(lRow, iOffset + i).Value
					' An empty cell leaves the field at its default; a value that cannot be
					' converted throws, and the caller then reports the whole query as failed.
					If lValue IsNot Nothing Then lFields(i).SetValue(lEntry, Convert.ChangeType(lValue, lFields(i).FieldType))
				Next
				lEntries.Add(lEntry)
			End If
			lRow += 1
		Loop
		' Returns an empty typed array when no row matches, never Nothing.
		Return lEntries.ToArray(iType)
	End Function

	Private Shared Function ReadPropertiesFromIndex(ByVal iSheet As Object, ByVal iIndex As Integer) As BExDeSer_Properties()
		Return DirectCast(ReadTableFromIndex(iSheet, iIndex, psProperties, GetType(BExDeSer_Properties)), BExDeSer_Properties())
	End Function

	Private Shared Function ReadDimensionsFromIndex(ByVal iSheet As Object, ByVal iIndex As Integer) As BExDeSer_Dim()
		Return DirectCast(ReadTableFromIndex(iSheet, iIndex, pSDimOffset, GetType(BExDeSer_Dim)), BExDeSer_Dim())
	End Function

	Private Shared Function ReadMemTableFromIndex(ByVal iSheet As Object, ByVal iIndex As Integer) As BExDeSer_Mem()
		Return DirectCast(ReadTableFromIndex(iSheet, iIndex, psMemOffset, GetType(BExDeSer_Mem)), BExDeSer_Mem())
	End Function

	Private Shared Function ReadAtrTableFromIndex(ByVal iSheet As Object, ByVal iIndex As Integer) As BExDeSer_Atr()
		Return DirectCast(ReadTableFromIndex(iSheet, iIndex, psAtrOffset, GetType(BExDeSer_Atr)), BExDeSer_Atr())
	End Function

	Private Shared Function ReadCelTableFromIndex(ByVal iSheet As Object, ByVal iIndex As Integer) As BExDeSer_Cel()
		Return DirectCast(ReadTableFromIndex(iSheet, iIndex, psCelOffset, GetType(BExDeSer_Cel)), BExDeSer_Cel())
	End Function

	Private Shared Function ReadDrillTableFromIndex(ByVal iSheet As Object, ByVal iIndex As Integer) As BExDeSer_Drill()
		Return DirectCast(ReadTableFromIndex(iSheet, iIndex, psDrillOffset, GetType(BExDeSer_Drill)), BExDeSer_Drill())
	End Function

	Private Shared Function ReadConTableFromIndex(ByVal iSheet As Object, ByVal iIndex As Integer) As BExDeSer_Con()
		Return DirectCast(ReadTableFromIndex(iSheet, iIndex, psConOffset, GetType(BExDeSer_Con)), BExDeSer_Con())
	End Function

	Private Shared Function ReadFacTableFromIndex(ByVal iSheet As Object, ByVal iIndex As Integer) As BExDeSer_Fac()
		Return DirectCast(ReadTableFromIndex(iSheet, iIndex, psFacOffset, GetType(BExDeSer_Fac)), BExDeSer_Fac())
	End Function

	Private Shared Function ReadVarTableFromIndex(ByVal iSheet As Object, ByVal iIndex As Integer) As BExDeSer_Var()
		Return DirectCast(ReadTableFromIndex(iSheet, iIndex, psVarOffset, GetType(BExDeSer_Var)), BExDeSer_Var())
	End Function

	''' <summary>
	''' Splits the query's variable lines into the page-level container: one definition a variable
	''' (the first query that has it gives it) and one value a line.
	''' </summary>
	Private Shared Sub ReadCTVariablesTableFromIndex(ByVal iSheet As Object, ByVal iIndex As Integer, ByVal cDefinitions As ArrayList, ByVal cValues As ArrayList)
		For Each lVar As BExDeSer_Var In ReadVarTableFromIndex(iSheet, iIndex)
			Dim lKnown As Boolean = False
			' Linear search by VNAM over all definitions gathered so far, including those from
			' earlier queries; a later query's text or InfoObject for an already known name is
			' dropped.
			For Each lDefinition As BExDeSer_VariableDefinition In cDefinitions
				If lDefinition.VNAM = lVar.VNAM Then lKnown = True
			Next
			If Not lKnown Then
				Dim lDefinition As New BExDeSer_VariableDefinition
				lDefinition.VNAM = lVar.VNAM
				lDefinition.VTXT = lVar.VTXT
				lDefinition.IOBJNM = lVar.IOBJNM
				cDefinitions.Add(lDefinition)
			End If
			' Values are not deduplicated: each variable line of each query adds one, so the same
			' VNAM can end up with several values.
			Dim lValue As New BExDeSer_VariableValues
			lValue.VNAM = lVar.VNAM
			lValue.SIGN = lVar.SIGN
			lValue.OPT = lVar.OPT
			lValue.LOW = lVar.LOW
			lValue.HIGH = lVar.HIGH
			cValues.Add(lValue)
		Next
	End Sub

	''' <summary>
	''' A flag in column iOffset of the query's row; as for the autofit option, any non-zero number is set.
	''' </summary>
	Private Shared Function ReadChangedQueryPropertiesFromIndex(ByVal iSheet As Object, ByVal iIndex As Integer, ByVal iOffset As Integer) As Boolean
		' An empty cell converts to 0 and so reads as not set; non-numeric text throws, which the
		' caller's Try reports.
		Return CInt(iSheet.Cells(iIndex, iOffset).Value) <> 0
	End Function

	''' <summary>
	''' Deletes the hierarchy and document icons that the 3.x add-in placed on the sheets: the
	''' shapes whose macro is in the old add-in. The upgraded grid draws its own icons.
	''' </summary>
	Private Shared Sub DeleteHierDocShapes(ByVal iWorkbook As Object)
		For Each lSheet As Object In iWorkbook.Worksheets
			' Counts down because deleting a shape shifts the indexes of the shapes after it;
			' counting up would skip shapes.
			For i As Integer = lSheet.Shapes.Count To 1 Step -1
				' The comparison ignores case, so any OnAction that mentions the old add-in is
				' removed, whatever its casing.
				If InStr(1, CStr(lSheet.Shapes(i).OnAction), "sapbex.xla!", CompareMethod.Text) > 0 Then lSheet.Shapes(i).Delete()
			Next
		Next
	End Sub
#End Region

#Region "Create Page"
	''' <summary>
	''' Create the Grid Item
	''' </summary>
	''' <param name="iRepositorySheet">Current Repository Sheet</param>
	''' <param name="iPrefix">Prefix for GridItem, identifies Query in Repository Sheet</param>
	''' <param name="iDPName">DataProvider Name</param>
	''' <param name="iId">Query Line Number</param>
	''' <param name="iRange">Range for the GridItem</param>
	''' <returns>BExDeSer_Item</returns>
	Private Shared Function CreateGridItem(ByVal iRepositorySheet As Object, ByVal iPrefix As String, ByVal iDPName As String, _
								   ByVal iId As Integer, ByVal iRange As Object) As BExDeSer_Item

		Dim lItem As BExDeSer_Item
		Dim lItemProp As BExDeSer_ItemProp
		Dim lItemProps As New Collections.ArrayList
		Dim lChartObject As Object
		Dim lWorkSheet As Object
		Dim lId As Integer
		Dim lChartID As Integer
		Dim lChart As Object
		' Chart objects are matched by this prefix followed by the chart type number from the
		' query's row.
		Dim lChartPrefix As String = "SAPBEXchart"

		TRACE.WriteLine("Create Grid Item : Begin")
		' lItemProp is refilled and added once per property, so the order of the adds is the order
		' of the properties in the item.
		lItem.Name = "ITEM_GRID_" & iPrefix
		' ...and save new renderproperties
		lItemProp.Name = "ITEM_NAME"
		lItemProp.Value = lItem.Name
		lItemProps.Add(lItemProp)
		lItemProp.Name = "RENDER_ASSEMBLY"
		lItemProp.Value = "BExAddin, Version=7000.0.0.0, Culture=neutral, PublicKeyToken=null"
		lItemProps.Add(lItemProp)
		lItemProp.Name = "RENDER_CLASS"
		lItemProp.Value = "dramevel.bi.et.analyzer.addin.BExItemGrid"
		lItemProps.Add(lItemProp)
		lItemProp.Name = "DATA_PROVIDER"
		lItemProp.Value = iDPName
		lItemProps.Add(lItemProp)
		lItemProp.Name = "SHEET"
		lItemProp.Value = iRange.Parent.Name
		lItemProps.Add(lItemProp)
		lItemProp.Name = "RANGE"
		lItemProp.Value = iRange.address
		lItemProps.Add(lItemProp)
		lItemProp.Name = "FORMAT"
		' Depends on ReadRegistryFlags having run before; with no registry value, grid formatting
		' is on.
		If pApplyGridFormatOnUpgrade Then
			lItemProp.Value = "X"
		Else
			lItemProp.Value = ""
		End If
		lItemProps.Add(lItemProp)
		lItemProp.Name = "NAVIGATION"
		lItemProp.Value = "X"
		lItemProps.Add(lItemProp)
		lItemProp.Name = "HIERARCHY_ICONS"
		lItemProp.Value = "X"
		lItemProps.Add(lItemProp)
		lItemProp.Name = "SORT_ICONS"
		lItemProp.Value = "X"
		lItemProps.Add(lItemProp)
		'New Properties for support of 3.x addin
		lItemProp.Name = "FORMULA"
		lItemProp.Value = ""
		lItemProps.Add(lItemProp)
		lItemProp.Name = "INPUT"
		lItemProp.Value = ""
		lItemProps.Add(lItemProp)
		lItemProp.Name = "ADJUST_PRINT_AREA"
		lItemProp.Value = ""
		lItemProps.Add(lItemProp)
		lItemProp.Name = "PROTECTION"
		lItemProp.Value = ""
		lItemProps.Add(lItemProp)
		' New properties for Charts
		lId = CInt(iPrefix.Substring(7))
		lChartID = CInt(iRepositorySheet.Cells(lId + 3, 14).value) ' chart type
		' Type 0 means no chart. Otherwise every worksheet of the workbook is searched; e.g. type
		' 2 looks for a chart object named SAPBEXchart2, and each match adds a CHART and
		' CHART_SHEET pair.
		If lChartID <> 0 Then
			For Each lWorkSheet In iRepositorySheet.Parent.Worksheets
				For Each lChartObject In lWorkSheet.ChartObjects
					If CStr(lChartObject.Name) = (lChartPrefix & CStr(lChartID)) Then 'chart name
						lItemProp.Name = "CHART"
						lItemProp.Value = lChartObject.Name
						lItemProps.Add(lItemProp)
						lItemProp.Name = "CHART_SHEET"
						lItemProp.Value = lChartObject.Parent.Name
						lItemProps.Add(lItemProp)
					End If
				Next
			Next
		End If

		lItemProp.Name = "AUTOFIT"
		' Column 17 of the query's row: any non-zero number turns autofit on, and an empty cell
		' leaves it off.
		If CInt(iRepositorySheet.Cells(lId + 3, 17).value) <> 0 Then	'Autofit Option!!
			lItemProp.Value = "X"
		Else
			lItemProp.Value = ""
		End If
		lItemProps.Add(lItemProp)

		' save it
		lItem.Properties = DirectCast(lItemProps.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
		TRACE.WriteLine("Create Grid Item : End")
		Return lItem
	End Function

#End Region	' 'Create Page'

End Class
