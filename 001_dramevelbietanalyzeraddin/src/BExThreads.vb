Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.BExOpenSaveServices

''' <summary>
''' Runs the add-in's steps on the engine: an executer changes the navigation, the planning buffer
''' or opens a dialog, and the steps around it read the new data (FrontendUpdate) and draw the
''' items again (Render). Every step runs on the calling thread, the one that owns Excel's objects;
''' while it runs the cursor shows the wait pointer.
''' </summary>
Public NotInheritable Class BExThreads

    Private Sub New()
    End Sub

    ''' <summary>A step without arguments: a dialog's apply, a render call back.</summary>
    Public Delegate Sub SubmitDialogue()
    ''' <summary>Sets the drill state of a hierarchy node (BExDimension.SetDrillState).</summary>
    Public Delegate Function SetDrillState(ByVal iPosition As String, ByVal iState As String) As Object
    ''' <summary>A step that takes a parameter set (opening a query).</summary>
    Public Delegate Sub ParameterSub(ByVal iParameter As BExParameter)

#Region "Process"
    ''' <summary>Runs the executer; the cursor is the wait pointer before (iWaitCursor) and the default one after it (iResetCursor).</summary>
    Public Shared Sub Execute(ByVal iExecuter As BExExecuter, ByVal iWaitCursor As Boolean, ByVal iResetCursor As Boolean)
        If iWaitCursor Then BExConnect.Cursor = BExConnect.MousePointer.Wait
        Try
            iExecuter.Execute()
        Finally
            If iResetCursor Then BExConnect.Cursor = BExConnect.MousePointer.Default
        End Try
    End Sub

    ''' <summary>Reads the data of the application's data providers and draws the items (iRender).</summary>
    Public Shared Sub ProcessFrontendUpdate(ByVal iApplication As BExApplication, ByVal iRender As Boolean)
        iApplication.FrontendUpdate(False, False, Nothing)
        If iRender Then iApplication.Render()
    End Sub

    ''' <summary>Hands a command to the application (SET_ITEM, ...), then reads the data (iFrontendUpdate) and draws (iRender).</summary>
    Public Shared Sub Process(ByVal iParameter As BExParameter, ByVal iFrontendUpdate As Boolean, ByVal iRender As Boolean, ByVal iStatusText As String, ByVal iWaitCursor As Boolean)
        Dim lApplication As BExExcelApplication = BExConnect.BExWorkbook(If(iParameter("WORKBOOK") = "", Nothing, iParameter("WORKBOOK")), False)
        If lApplication Is Nothing Then Return
        If iStatusText <> "" Then BExConnect.SetStatusBar(iStatusText)
        Execute(New ProcessParameterSubExecuter(AddressOf lApplication.Process, iParameter), iWaitCursor, iWaitCursor)
        If iFrontendUpdate Then lApplication.FrontendUpdate(False, False, Nothing)
        If iRender Then lApplication.Render()
    End Sub

    ''' <summary>Hands the commands of a button to the application in their order, then reads the data and draws.</summary>
    Public Shared Sub Process(ByVal iParameters As BExParameter(), ByVal iStatusText As String, ByVal iApplication As BExApplication)
        If iStatusText <> "" Then BExConnect.SetStatusBar(iStatusText)
        For Each lParameter As BExParameter In iParameters
            iApplication.Process(lParameter)
        Next
        ProcessFrontendUpdate(iApplication, True)
    End Sub

    ''' <summary>Refreshes the item's data provider (single query refresh).</summary>
    Public Shared Sub Process(ByVal iItem As BExItem, ByVal iStatusText As String)
        If iItem.DataProvider Is Nothing Then Return
        BExConnect.SetStatusBar(iStatusText)
        Execute(New ProcessDataProviderRefreshExecuter(iItem.DataProvider), True, True)
    End Sub

    ''' <summary>A click on one of the add-in's shapes (named iIconName) reaches the shape's owner as a user interaction.</summary>
    Public Shared Sub Process(ByVal iIconName As String, ByVal iApplication As BExExcelApplication)
        If iApplication Is Nothing Then Return
        Dim lShape As BExShape = BExShape.Item(iIconName, iApplication)
        If lShape Is Nothing Then Return
        BExUserInteraction.ProcessUserInteraction(AddressOf lShape.RaiseClicked, BExUserInteraction.BExStepType.IconClicked)
    End Sub

    ''' <summary>Applies a dialog's settings (iSubmit), then reads the data and draws.</summary>
    Public Shared Sub Process(ByVal iSubmit As SubmitDialogue, ByVal iApplication As BExApplication)
        BExConnect.Cursor = BExConnect.MousePointer.Wait
        Try
            iSubmit()
            ProcessFrontendUpdate(iApplication, True)
        Finally
            BExConnect.Cursor = BExConnect.MousePointer.Default
        End Try
    End Sub

    ''' <summary>Sets the node iPosition of every dimension to iState, then reads the data and draws.</summary>
    Public Shared Sub Process(ByVal iActions As SetDrillState(), ByVal iPosition As String, ByVal iState As String)
        Dim lApplications As New List(Of BExApplication)
        For Each lAction As SetDrillState In iActions
            lAction(iPosition, iState)
            Dim lApplication As BExApplication = CType(lAction.Target, BExDimension).Request.DataProvider.Application
            If Not lApplications.Contains(lApplication) Then lApplications.Add(lApplication)
        Next
        lApplications.ForEach(Sub(a) ProcessFrontendUpdate(a, True))
    End Sub

    ''' <summary>Opens a query (iCompId; "" lets the user pick one) in a new workbook.</summary>
    Public Shared Sub ProcessOpenQuery(ByVal iCompId As String, ByVal iInfoCube As String, ByVal iRRIVariableValue As String)
        Dim lObject As New OSObjectInformation
        lObject.ObjTechName = iCompId
        lObject.AttributeKey = iInfoCube
        lObject.ObjType = BExObjects.BExObjectType.Query
        BExExcelApplication.OpenQuery(lObject, "", iRRIVariableValue)
    End Sub

    Public Shared Sub ProcessOpenView(ByVal iViewName As String)
        Dim lObject As New OSObjectInformation
        lObject.ObjTechName = iViewName
        lObject.ObjType = BExObjects.BExObjectType.View
        BExExcelApplication.OpenQuery(lObject)
    End Sub

    ''' <summary>Opens a workbook of the backend (iWorkbookId; "" lets the user pick one).</summary>
    Public Shared Sub ProcessOpenWorkbook(ByVal iWorkbookId As String, ByVal iWorkbookDescription As String)
        BExExcelApplication.OpenWorkbook(iWorkbookId, iWorkbookDescription, False)
    End Sub

    ''' <summary>The user gives the variables new values; the data is read again and drawn.</summary>
    Public Shared Sub ProcessRefreshVariables(ByVal iApplication As BExApplication)
        If iApplication Is Nothing Then Return
        iApplication.Refresh(True, True, False, Nothing, False, False)
        iApplication.Render()
    End Sub

    ''' <summary>Opens the documents of the data provider's cells, values or objects in the web runtime.</summary>
    Private Shared Sub ShowDocuments(ByVal iDataProvider As BExDataProvider, ByVal iParameters As String)
        Dim lView As String = "DOC_" & BExGUID.GetGuid25()
        Dim lErrorCode As Integer, lErrorText As String = "", lMessages As Communication.RSWAD.BICS_PROV_T_MESSAGE = Nothing, lException As Exception = Nothing
        iDataProvider.SaveView(lView, iDataProvider.Request.Properties.QueryDescription, False, True)
        Dim lUrl As String = Communication.BExURLServices.ConstructURL3x(Communication.UrlService.cDefault, "cmd=LDOC&DATA_PROVIDER_ID=" & lView _
            & "&TEMPLATE_ID=0ADHOC&CMD_1=CMD%3dPROCESS_HELP_WINDOW%26DATA_PROVIDER%3dDP%26HELP_SERVICE%3dDOCUMENTS" & iParameters, _
            lErrorCode, lErrorText, lMessages, lException)
        Try
            If lUrl <> "" Then System.Diagnostics.Process.Start(lUrl)
        Catch ex As System.ComponentModel.Win32Exception
            Trace.WriteLine("BExThreads.ShowDocuments: " & ex.Message)
        End Try
    End Sub

    Private Shared Function UrlParameter(ByVal iName As String, ByVal iValue As String) As String
        Return "%26" & iName & "%3d" & Uri.EscapeDataString(If(iValue, ""))
    End Function
#End Region

#Region "Executers"
    ''' <summary>
    ''' One step of the user. Steps with UserInteractionThread run as they are (they open a dialog
    ''' or draw themselves); the others are followed by a FrontendUpdate and a Render.
    ''' </summary>
    Public MustInherit Class BExExecuter
        Public Sub New()
        End Sub

        Public MustOverride Sub Execute()

        Public Overridable ReadOnly Property UserInteractionThread() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    ''' <summary>An executer whose step is given as a delegate; iOwnInteraction marks a step that opens a dialog or draws itself.</summary>
    Public MustInherit Class BExActionExecuter
        Inherits BExExecuter
        Private ReadOnly pAction As Action
        Private ReadOnly pOwnInteraction As Boolean

        Protected Sub New(ByVal iAction As Action, Optional ByVal iOwnInteraction As Boolean = False)
            pAction = iAction
            pOwnInteraction = iOwnInteraction
        End Sub

        Public Overrides Sub Execute()
            pAction()
        End Sub

        Public Overrides ReadOnly Property UserInteractionThread() As Boolean
            Get
                Return pOwnInteraction
            End Get
        End Property
    End Class

    Private Shared Function ItemsOf(ByVal iDataProvider As BExDataProvider) As ArrayList
        Dim lItems As New ArrayList
        For Each lItem As BExItem In iDataProvider.Application.Items
            If lItem.DataProvider Is iDataProvider Then lItems.Add(lItem)
        Next
        Return lItems
    End Function

    ''' <summary>Runs a step, then reads the data (of iDataProvider only, when given) and draws its items.</summary>
    Public Class ProcessExecuteAndRenderExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iApplication As BExApplication, ByVal iCommand As BExExecuter, ByVal iDataProvider As BExDataProvider)
            MyBase.New(Sub()
                           iCommand.Execute()
                           If iDataProvider Is Nothing Then
                               ProcessFrontendUpdate(iApplication, True)
                           Else
                               iApplication.FrontendUpdate(False, False, New ArrayList({iDataProvider}))
                               iApplication.Render(ItemsOf(iDataProvider), BExApplication.BExRenderMode.Normal)
                           End If
                       End Sub)
        End Sub
    End Class

    Public Class ProcessParameterSubExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iSub As ParameterSub, ByVal iParameter As BExParameter)
            MyBase.New(Sub() iSub(iParameter))
        End Sub
    End Class

    ''' <summary>Refreshes one data provider (reads definition and data again) and draws its items.</summary>
    Public Class ProcessDataProviderRefreshExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iDataProvider As BExDataProvider)
            MyBase.New(Sub()
                           iDataProvider.Application.Refresh(False, False, False, New ArrayList({iDataProvider}), False, True)
                           iDataProvider.Application.Render(ItemsOf(iDataProvider), BExApplication.BExRenderMode.Normal)
                       End Sub)
        End Sub
    End Class

    ''' <summary>Refreshes the application; iSubmitVariables submits the variables' values.</summary>
    Public Class ProcessRefreshExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iApplication As BExApplication, ByVal iSubmitVariables As Boolean)
            MyBase.New(Sub() iApplication.Refresh(iSubmitVariables, False, False, Nothing, False, False))
        End Sub
    End Class

    ''' <summary>One navigation step back.</summary>
    Public Class ProcessBackExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iDataProvider As BExDataProvider)
            MyBase.New(AddressOf iDataProvider.Back)
        End Sub
    End Class

    ''' <summary>Back to the query's start.</summary>
    Public Class ProcessResetExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iRequest As BExRequest)
            MyBase.New(AddressOf iRequest.Reset)
        End Sub
    End Class

    ''' <summary>
    ''' Drills the dimension down (rows), across (columns) or removes it (free). With the
    ''' InfoObject of a dimension on that axis it is placed right after that one.
    ''' </summary>
    Public Class ProcessExpandExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iDimension As BExDimension, ByVal iAxis As BExDimension.BExAxis, Optional ByVal iInfoObject As String = Nothing)
            MyBase.New(Sub()
                           Dim lParent As BExDimension = If(iInfoObject = "", Nothing, iDimension.Request.Dimensions(iInfoObject))
                           If lParent IsNot Nothing AndAlso lParent.Axis = iAxis AndAlso iAxis <> BExDimension.BExAxis.FREE Then
                               iDimension.SetNavigationState(iAxis, lParent.Posit + 1)
                           Else
                               iDimension.Expand(iAxis)
                           End If
                       End Sub)
        End Sub
    End Class

    Public Class ProcessExchangeExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iDimensions As BExDimensions, ByVal iInfoObject1 As String, ByVal iInfoObject2 As String)
            MyBase.New(Sub() iDimensions.Exchange(iInfoObject1, iInfoObject2))
        End Sub
    End Class

    ''' <summary>Opens or closes a hierarchy node (toggles its drill state).</summary>
    Public Class ProcessExandCollapseExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iDimension As BExDimension, ByVal iPosition As String)
            MyBase.New(Sub() iDimension.SetDrillState(iPosition))
        End Sub
    End Class

    Public Class ProcessExpandToLevelExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iDimension As BExDimension, ByVal iLevel As Integer)
            MyBase.New(Sub() iDimension.ExpandToLevel(iLevel))
        End Sub
    End Class

    ''' <summary>Opens the node at iPosition of the universal hierarchy, so the next characteristic's values show below it.</summary>
    Public Class ProcessExpandToUhry
        Inherits BExActionExecuter
        Public Sub New(ByVal iDimension As BExDimension, ByVal iPosition As String, ByVal iExpandType As String, ByVal iColumn As Integer, ByVal iRow As Integer)
            MyBase.New(Sub() iDimension.SetDrillState(iPosition, "E"))
        End Sub
    End Class

    Public Class ProcessSortExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iDimension As BExDimension, ByVal iSortType As BExDimension.BExSortType, ByVal iSortDirection As BExDimension.BExSortDirection, ByVal iSortObject As String)
            MyBase.New(Sub() iDimension.Sort(iSortType, iSortDirection, iSortObject))
        End Sub
    End Class

    ''' <summary>Filters on the values; iRemoveDrillDown then takes the dimension off its axis ("keep filter value").</summary>
    Public Class ProcessSetFilterValuesExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iFilters As BExFilters, ByVal iValues As Object, Optional ByVal iText As String = Nothing, Optional ByVal iRemoveDrillDown As Boolean = False)
            MyBase.New(Sub()
                           iFilters.SetFilterValues(iValues, False, False)
                           If iRemoveDrillDown Then iFilters.Dimension.Expand(BExDimension.BExAxis.FREE)
                       End Sub)
        End Sub
    End Class

    ''' <summary>Removes the filter; iRender reads the data and draws right away.</summary>
    Public Class ProcessRemoveFilterExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iFilters As BExFilters, Optional ByVal iRender As Boolean = False)
            MyBase.New(Sub()
                           iFilters.RemoveFilter()
                           If iRender Then ProcessFrontendUpdate(iFilters.Dimension.Request.DataProvider.Application, True)
                       End Sub)
        End Sub
    End Class

    ''' <summary>Filters on the values and puts the drill-down dimension where the filtered one was on the axis.</summary>
    Public Class ProcessFilterAndDrillDownExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iFilters As BExFilters, ByVal iValues As ICollection, ByVal iDrillDownDimension As BExDimension, ByVal iAxis As BExDimension.BExAxis)
            MyBase.New(Sub()
                           Dim lPosition As Integer = iFilters.Dimension.Posit
                           iFilters.SetFilterValues(iValues, False, False)
                           iFilters.Dimension.Expand(BExDimension.BExAxis.FREE)
                           iDrillDownDimension.SetNavigationState(iAxis, lPosition)
                       End Sub)
        End Sub
    End Class

    ''' <summary>Copies the item's sheet once per value of the dimension; each copy shows one value.</summary>
    Public Class ProcessDrillAcrossSheetsExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iDimension As BExDimension, ByVal iItem As BExExcelItem)
            MyBase.New(Sub() DrillAcrossSheets(iDimension, iItem))
        End Sub
    End Class

    Private Shared Sub DrillAcrossSheets(ByVal iDimension As BExDimension, ByVal iItem As BExExcelItem)
        Dim lApplication As BExExcelApplication = iItem.Application
        For Each lRow As DataRow In iDimension.GetMemberList(iDimension.TextType, iDimension.Presentation, BExDimension.BExDimensionReadMode.Posted, 0).Rows
            Dim lValue As String = lRow(0).CharacteristicValueInternal
            iItem.Worksheet.Activate()
            BExMenu.ProcessCMD(BExMenu.CMD.CopySheet)
            Dim lSheetName As String = lApplication.Workbook.ActiveSheet.Name
            If lSheetName = iItem.WorksheetName Then Return
            For Each lItem As BExExcelItem In lApplication.Items
                If lItem.WorksheetName = lSheetName AndAlso lItem.DataProvider IsNot Nothing AndAlso lItem.DataProvider.Request.Dimensions(iDimension.InfoObject) IsNot Nothing Then
                    lItem.DataProvider.Request.Dimensions(iDimension.InfoObject).Filters.SetFilterValue(lValue)
                End If
            Next
        Next
    End Sub

    Public Class ProcessToggleConditionStateExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iCondition As BExCondition)
            MyBase.New(Sub() iCondition.SetActive(iCondition.Active <> BExCondition.BExConditionState.cActive))
        End Sub
    End Class

    Public Class ProcessToggleExceptionStateExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iException As BExException)
            MyBase.New(Sub() iException.SetActive(Not iException.Active))
        End Sub
    End Class

    ''' <summary>Hands a planning command (CMD) for all data providers to the application.</summary>
    Private Shared Sub ProcessPlanning(ByVal iApplication As BExApplication, ByVal iCommand As String)
        Dim lParameter As New BExParameter
        lParameter.Add("CMD", iCommand)
        iApplication.Process(lParameter)
    End Sub

    ''' <summary>Transfers the values typed into input-ready cells.</summary>
    Public Class ProcessCheckValuesExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iApplication As BExApplication)
            MyBase.New(Sub() ProcessPlanning(iApplication, "VALUE_CHECK"))
        End Sub
    End Class

    ''' <summary>Saves the plan values.</summary>
    Public Class ProcessSubmitValuesExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iApplication As BExApplication)
            MyBase.New(Sub() ProcessPlanning(iApplication, "SAVE_AREA"))
        End Sub
    End Class

    ''' <summary>Drops the transferred, unsaved plan values.</summary>
    Public Class ProcessResetValuesExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iApplication As BExApplication)
            MyBase.New(Sub() ProcessPlanning(iApplication, "RESET_AREA"))
        End Sub
    End Class

    ''' <summary>Drops the values typed into the cells that are not transferred yet.</summary>
    Public Class ProcessResetExcelValuesExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iApplication As BExApplication)
            MyBase.New(Sub() ProcessPlanning(iApplication, "RESET_CHANGES"))
        End Sub
    End Class

    ''' <summary>The grid becomes formulas; it draws itself.</summary>
    Public Class ProcessConvertToFormulaExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iGrid As BExItemGrid)
            MyBase.New(AddressOf iGrid.ConvertToFormula, True)
        End Sub
    End Class

    Public Class ProcessDeleteExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iItem As BExItem)
            MyBase.New(Sub() iItem.Application.Items.Delete(iItem.Name))
        End Sub
    End Class

    ''' <summary>Shows or hides the messages of a type in a message list, which is then drawn again (iRender).</summary>
    Public Class ProcessRenderMessageList
        Inherits BExActionExecuter
        Public Sub New(ByVal iRender As SubmitDialogue, ByVal iType As BExMessage.MessageType, ByVal iItem As BExItem, ByVal iDisplay As Boolean)
            MyBase.New(Sub()
                           CType(iItem, BExItemMessageList).SetDisplayDetail(iType, iDisplay)
                           iRender()
                       End Sub, True)
        End Sub
    End Class

    Public Class ProcessItemProperties
        Inherits BExActionExecuter
        Public Sub New(ByVal iItem As BExItem)
            MyBase.New(Sub() iItem.PropertiesDialog(True), True)
        End Sub
    End Class

    Public Class ProcessQueryPropertiesDialogueExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iDataProvider As BExDataProvider)
            MyBase.New(Sub() Call New BExHWindQueryProperties(iDataProvider).ShowDialog(), True)
        End Sub
    End Class

    Public Class ProcessCharacteristicPropertiesDialogueExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iDimension As BExDimension)
            MyBase.New(Sub() Call New BExHWindCharacteristicProperties(iDimension).ShowDialog(), True)
        End Sub
    End Class

    Public Class ProcessCellPropertiesDialogueExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iCells As BExCell(), ByVal iText As String, ByVal iEnableSorting As Boolean, ByVal iMember As BExMember)
            MyBase.New(Sub() Call New BExHWindKeyfigureProperties(iCells, iText, iEnableSorting, iMember).ShowDialog(), True)
        End Sub
    End Class

    Public Class ProcessNewLocalFormulaExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iStructure As BExDimension)
            MyBase.New(Sub() Call New BExHWindLocalFormula(iStructure).ShowDialog(), True)
        End Sub
    End Class

    Public Class ProcessChangeLocalFormulaExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iMember As BExMember)
            MyBase.New(Sub() Call New BExHWindLocalFormula(iMember.Members.Dimension, iMember).ShowDialog(), True)
        End Sub
    End Class

    Public Class ProcessJumpExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iReciever As BExReciever, ByVal iRow As Integer, ByVal iColumn As Integer, ByVal iInfoObject As String)
            MyBase.New(Sub() iReciever.Jump(iRow, iColumn, iInfoObject), True)
        End Sub
    End Class

    ''' <summary>Offers every receiver of the grid's query in a context menu of its own.</summary>
    Public Class ProcessJumpMoreExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iGrid As BExItemGrid, ByVal iRow As Integer, ByVal iColumn As Integer, ByVal iInfoObject As String)
            MyBase.New(Sub() iGrid.ShowDynRRIContextMenu(iRow, iColumn, iInfoObject, iGrid.DataProvider.Request.RecieverList), True)
        End Sub
    End Class

    ''' <summary>The documents of a data cell (0-based row and column), or of all cells (-1, -1).</summary>
    Public Class ProcessJumpDocumentsDataExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iRequest As BExRequest, ByVal iRow As Integer, ByVal iColumn As Integer)
            MyBase.New(Sub() ShowDocuments(iRequest.DataProvider, UrlParameter("DATA_ROW", CStr(iRow)) & UrlParameter("DATA_COLUMN", CStr(iColumn))), True)
        End Sub
    End Class

    ''' <summary>The documents of a characteristic value.</summary>
    Public Class ProcessJumpDocumentsMasterDataExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iDimension As BExDimension, ByVal iValue As String)
            MyBase.New(Sub() ShowDocuments(iDimension.Request.DataProvider, UrlParameter("IOBJNM", iDimension.InfoObject) & UrlParameter("CHAVL", iValue)), True)
        End Sub
    End Class

    ''' <summary>The documents of a characteristic (or one of its attributes).</summary>
    Public Class ProcessJumpDocumentsMetaDataExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iDimension As BExDimension, ByVal iAttribute As String)
            MyBase.New(Sub() ShowDocuments(iDimension.Request.DataProvider, UrlParameter("IOBJNM", iDimension.InfoObject) & UrlParameter("ATTRIBUTE", iAttribute)), True)
        End Sub
    End Class

    ''' <summary>The documents of the query.</summary>
    Public Class ProcessJumpDocumentsQueryMetaDataExecuter
        Inherits BExActionExecuter
        Public Sub New(ByVal iDataProvider As BExDataProvider)
            MyBase.New(Sub() ShowDocuments(iDataProvider, UrlParameter("QUERY", iDataProvider.Query)), True)
        End Sub
    End Class
#End Region

End Class
