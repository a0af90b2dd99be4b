Imports System.Reflection
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.Communication.RSR_XLS_RFC
Imports dramevel.bi.et.analyzer.api.variables

''' <summary>
''' One analysis application (the design of a workbook): its items, data providers, variables,
''' messages and properties. Process is the one entry for commands; FrontendUpdate reads the data,
''' Render has the items draw it. The host (the add-in) derives from it and overrides the hooks.
''' </summary>
Public Class BExApplication

#Region "Types"
    Public Enum AllowedDecimalSeparators
        dot
        comma
    End Enum

    ''' <summary>Normal lets each item decide whether to draw again, Full forces every item.</summary>
    Public Enum BExRenderMode
        Normal = 0
        eNormal = Normal
        bxcRenderModeDefault = Normal
        BExNoForce = Normal
        HandleSubrequest = Normal
        Full = 1
        cRenderAll = Full
        iDesign = Full
    End Enum

    ''' <summary>
    ''' All brings the data providers online and reads their data; OutboundOnly brings them online
    ''' (state only) without reading data.
    ''' </summary>
    Public Enum BExSynchronizationMode
        bxcSynchronizationModeAll = 0
        Refresh = bxcSynchronizationModeAll
        iFrontendUpdate = bxcSynchronizationModeAll
        OutboundOnly = 1
        bxcSynchronizationModeDataProviderStates = OutboundOnly
        iUpdateSidPos = OutboundOnly
    End Enum

    Public Enum BExTransferMode
        Automatic
        Ask
        Deactivated
    End Enum

    Public Enum BExStatisticEventID
        OverallProcessingStep = 1
        ExcelRuntime = 2
        network = 3
        open_workbook = 4
        WorkbookSave = 5
        SAVE_WORKBOOK_SERVER = 6
        BUD_WORKBOOK_REMOVE = 7
        ProcessDialog = 8
    End Enum

    Public Enum draw_total
        open_workbook = BExStatisticEventID.open_workbook
    End Enum

    Public Enum BExStatisticHandleType
        undefined
        None
        Action
        Detailed
        Data
        Item
        WORKBOOK
        xls
    End Enum

    Public Enum BExStatisticHandle
        NOHANDLE
        SAVE_WORKBOOK
        xlsNo
    End Enum

    ''' <summary>
    ''' The backend connection failed while the engine worked; carries the backend's messages.
    ''' </summary>
    Public Class BExConnectionLostException
        Inherits Exception

        Private ReadOnly pMessages As BExMessages

        Public Sub New(ByVal iException As Exception, ByVal itMessages As BICS_PROV_T_MESSAGE)
            MyBase.New(If(iException Is Nothing, "", iException.Message), iException)
            pMessages = New BExMessages(itMessages)
        End Sub

        Public ReadOnly Property MessageCollection() As BExMessages
            Get
                Return pMessages
            End Get
        End Property
    End Class

    ''' <summary>The application's objects are gone: it is to be dropped (the host catches it).</summary>
    Public Class DeleteMe
        Inherits Exception
    End Class

    ''' <summary>One row of the statistics sent with the backend calls.</summary>
    Private Class StatisticEvent
        Public Property EVENTID As String
        Public Property HANDLETP As String
        Public Property HANDLE As String
        Public Property UIHANDLE As String
        Public Property EVTIME As String
        Public Property BYTES As String
    End Class
#End Region

#Region "Shared"
    Private Shared ReadOnly psStatisticInfo As New RSBOLAP_BICS_CONSUMER.RSSTA_S_EVENTINPUTTable
    Private Shared psHandleCounter As Integer
    Private Shared psDialogStart As Date
    Private Shared psDialogName As String = ""

    Public Shared Property DecimalSeparator As AllowedDecimalSeparators
    Public Shared Property bButtonClickProcess As Boolean
    Public Shared Property bPauseRefresh As Boolean
    Public Shared Property bRRMQyery As Boolean

    ''' <summary>The backend connection broke (a communication failure invalidated it).</summary>
    Public Shared Event BackendConnectionCut()

    Shared Sub New()
        AddHandler BExSAPConnection.InvalidateConnection, AddressOf SAPConnection_InvalidateConnection
    End Sub

    Private Shared Sub SAPConnection_InvalidateConnection(ByVal iArgs As BExCommunicationEventArgs)
        RaiseEvent BackendConnectionCut()
    End Sub

    ''' <summary>The statistic events collected since the last closed step (a table that 003 sends along).</summary>
    Public Shared ReadOnly Property StatisticInfo() As Object
        Get
            Return psStatisticInfo
        End Get
    End Property

    ''' <summary>
    ''' Records a statistic event while the connection keeps statistics: iTime in seconds, iHandle
    ''' the name of what was measured, iUIHandle the handle of the application or item, iBytes the
    ''' bytes transferred.
    ''' </summary>
    Public Shared Sub AddStatisticInfo1(ByVal iEventId As Object, ByVal iHandleType As BExStatisticHandleType, ByVal iTime As Decimal, _
                                        ByVal iHandle As String, ByVal iUIHandle As Object, ByVal iBytes As Long)
        If Not CommunicationFactory.KeepStatisticInfo Then Return
        Dim lEvent As New StatisticEvent
        lEvent.EVENTID = CInt(iEventId).ToString
        lEvent.HANDLETP = iHandleType.ToString
        lEvent.HANDLE = If(iHandle, "")
        lEvent.UIHANDLE = CStr(iUIHandle)
        lEvent.EVTIME = iTime.ToString(Globalization.CultureInfo.InvariantCulture)
        lEvent.BYTES = iBytes.ToString
        SyncLock psStatisticInfo
            psStatisticInfo.Add(lEvent)
        End SyncLock
    End Sub

    ''' <summary>A modal dialog (the selector, the query designer) starts: its time is measured apart.</summary>
    Public Shared Sub SendProcessDialogStartEvent(ByVal iDialog As Object)
        psDialogName = iDialog.ToString
        psDialogStart = Now
    End Sub

    Public Shared Sub SendProcessDialogEndEvent()
        If psDialogName = "" Then Return
        AddStatisticInfo1(BExStatisticEventID.ProcessDialog, BExStatisticHandleType.Action, _
                          CDec((Now - psDialogStart).TotalSeconds), psDialogName, 0, 0)
        psDialogName = ""
    End Sub
#End Region

#Region "Fields"
    Private ReadOnly pHandle As Integer
    Private ReadOnly pItems As BExItems
    Private ReadOnly pMessages As New BExMessages
    Private ReadOnly pProperties As BExApplicationProperties
    Private ReadOnly pDataProviders As BExDataProviders
    Private ReadOnly pVariableContainer As BExVariables
    Private pDisplayObject As BExDisplay
    Private pSynchronize As Boolean
    Private pServerStateExists As Boolean
    Private pUseCompression As Boolean
    Private pMessagePopup As IBExMessagePopup
    Private pDisposed As Boolean
#End Region

    ''' <summary>iTrusted: the workbook is trusted; temporary files then go to the trusted folder (BExUtil.Temp).</summary>
    Public Sub New(ByVal iTrusted As Boolean)
        BExUtil.Trusted = iTrusted
        psHandleCounter += 1
        pHandle = psHandleCounter
        pItems = New BExItems(Me)
        pProperties = New BExApplicationProperties(Me)
        pDataProviders = New BExDataProviders(Me)
        pVariableContainer = New BExVariables(Me)
        AddHandler CommunicationFactory.MainConnectionChanged, AddressOf CommunicationFactory_MainConnectionChanged
    End Sub

#Region "Properties"
    Public ReadOnly Property Items() As BExItems
        Get
            Return pItems
        End Get
    End Property

    Public ReadOnly Property DataProviders() As BExDataProviders
        Get
            Return pDataProviders
        End Get
    End Property

    Public ReadOnly Property VariableContainer() As BExVariables
        Get
            Return pVariableContainer
        End Get
    End Property

    Public ReadOnly Property Messages() As BExMessages
        Get
            Return pMessages
        End Get
    End Property

    Public ReadOnly Property Properties() As BExApplicationProperties
        Get
            Return pProperties
        End Get
    End Property

    Public Property DisplayObject() As BExDisplay
        Get
            Return pDisplayObject
        End Get
        Set(ByVal value As BExDisplay)
            pDisplayObject = value
        End Set
    End Property

    Public ReadOnly Property Handle() As Object
        Get
            Return pHandle
        End Get
    End Property

    ''' <summary>The application's name, from its handle: it stays the same while the description changes (the host keys its icons by it).</summary>
    Public ReadOnly Property Name() As String
        Get
            Return "APPLICATION_" & pHandle
        End Get
    End Property

    Public Property Description() As String
        Get
            Return pProperties.Value("DESCRIPTION")
        End Get
        Set(ByVal value As String)
            pProperties.Value("DESCRIPTION") = value
        End Set
    End Property

    Public Property VariantToUse() As String
        Get
            Return pProperties.Value("VARIANT")
        End Get
        Set(ByVal value As String)
            pProperties.Value("VARIANT") = value
        End Set
    End Property

    Public Property VariantUseDefault() As Boolean
        Get
            Return pProperties.Value("VARIANT_DEFAULT") = "X"
        End Get
        Set(ByVal value As Boolean)
            pProperties.Value("VARIANT_DEFAULT") = If(value, "X", "")
        End Set
    End Property

    Public Property FrontendVersionInfo() As String
        Get
            Return pProperties.Value("FRONTEND_VERSION_INFO")
        End Get
        Set(ByVal value As String)
            pProperties.Value("FRONTEND_VERSION_INFO") = value
        End Set
    End Property

    Public Property WorkbookRevision() As Integer
        Get
            Return CInt(Val(pProperties.Value("WORKBOOK_REVISION")))
        End Get
        Set(ByVal value As Integer)
            pProperties.Value("WORKBOOK_REVISION") = value.ToString
        End Set
    End Property

    ''' <summary>The design is stored compressed (GZip, Base64) instead of as plain XML.</summary>
    Public Property UseCompression() As Boolean
        Get
            Return pUseCompression
        End Get
        Set(ByVal value As Boolean)
            pUseCompression = value
        End Set
    End Property

    ''' <summary>The variants' parent: the numeric parent mode.</summary>
    Public ReadOnly Property ParentType() As Integer
        Get
            Return CInt(pProperties.ParentMode)
        End Get
    End Property

    ''' <summary>The variants' parent: the given parent value, else the workbook id.</summary>
    Public ReadOnly Property ParentName() As String
        Get
            If pProperties.ParentValue <> "" Then Return pProperties.ParentValue
            Return pProperties.WorkbookId
        End Get
    End Property

    ''' <summary>
    ''' True while the application is synchronized with the backend. Setting True synchronizes
    ''' (the data providers come online and their data is read); setting False pauses it.
    ''' </summary>
    Public Property Synchronize() As Boolean
        Get
            Return pSynchronize
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SynchronizeApplication(True, BExSynchronizationMode.bxcSynchronizationModeAll)
            Else
                pSynchronize = False
            End If
        End Set
    End Property

    ''' <summary>The application has been synchronized with the connected backend.</summary>
    Public ReadOnly Property ServerStateExists() As Boolean
        Get
            Return pServerStateExists AndAlso CommunicationFactory.Connected
        End Get
    End Property

    Public ReadOnly Property ServerStateExistsForADataProvider() As Boolean
        Get
            Return AssignedDataProviders().Exists(Function(d) d.Online)
        End Get
    End Property

    Public ReadOnly Property ServerStateExistsForAllDataProviders() As Boolean
        Get
            Return AssignedDataProviders().TrueForAll(Function(d) d.Online)
        End Get
    End Property

    ''' <summary>Plan values were transferred to the backend's buffer and are not yet saved.</summary>
    Public ReadOnly Property BufferContainsData() As Boolean
        Get
            Return AssignedDataProviders().Exists(Function(d) BExPlanning.ContainsData(d))
        End Get
    End Property
#End Region

#Region "Host hooks"
    Public Overridable ReadOnly Property Connect() As Object
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property DateMask() As String
        Get
            Return Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        End Get
    End Property

    Public Overridable ReadOnly Property TimeMask() As String
        Get
            Return Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern
        End Get
    End Property

    ''' <summary>The assembly that holds the item classes named by RENDER_CLASS.</summary>
    Public Overridable ReadOnly Property ExecutingAssembly() As Assembly
        Get
            Return Assembly.GetExecutingAssembly
        End Get
    End Property

    Public Overridable ReadOnly Property Hwnd() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overridable ReadOnly Property Precalculation() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>The design as the host stores it (what CreateFromDeSer was built from).</summary>
    Protected Overridable ReadOnly Property PageDefinition() As String
        Get
            Return Nothing
        End Get
    End Property

    Protected Overridable Sub BeforeRender()
    End Sub

    Protected Overridable Sub AfterRender()
    End Sub

    ''' <summary>Runs the host's exits after rendering; returns their run time in seconds.</summary>
    Protected Overridable Function CallExit() As Decimal
        Return 0
    End Function

    Protected Overridable Sub OnThemeChanged()
    End Sub

    Friend Sub RaiseThemeChanged()
        OnThemeChanged()
    End Sub

    ''' <summary>The connection changed: the backend state of the application is gone.</summary>
    Protected Overridable Sub CommunicationFactory_MainConnectionChanged(ByVal iEventArgs As BExCommunicationEventArgs)
        pServerStateExists = False
        pSynchronize = False
    End Sub

    ''' <summary>Jumps to a receiver; the engine itself can only open a receiver's URL.</summary>
    Public Overridable Sub Jump(ByVal iReceiverType As BExReciever.BExType, ByVal iReceiverContext As BExDeSer_RriContext)
        If iReceiverContext.URL <> "" Then Diagnostics.Process.Start(iReceiverContext.URL)
    End Sub
#End Region

#Region "Data"
    Private Function AssignedDataProviders(Optional ByVal iDataProviders As IEnumerable = Nothing) As List(Of BExDataProvider)
        Dim lResult As New List(Of BExDataProvider)
        For Each lDataProvider As BExDataProvider In If(iDataProviders, CType(pDataProviders, IEnumerable))
            If lDataProvider IsNot Nothing AndAlso lDataProvider.IsAssigned Then lResult.Add(lDataProvider)
        Next
        Return lResult
    End Function

    ''' <summary>
    ''' Brings the data providers online (with iForce also those already online), submitting the
    ''' variables when they need it; with mode All their data is read and the items get the new result sets.
    ''' </summary>
    Public Sub SynchronizeApplication(ByVal iForce As Boolean, ByVal iMode As BExSynchronizationMode)
        If Not CommunicationFactory.Connected Then
            pSynchronize = False
            Return
        End If
        Dim lDataProviders As New ArrayList
        For Each lDataProvider As BExDataProvider In AssignedDataProviders()
            If iForce OrElse Not lDataProvider.Online Then lDataProviders.Add(lDataProvider)
        Next
        If Not RefreshDataProviders(lDataProviders) Then Return
        pServerStateExists = True
        If pVariableContainer.Neccessary OrElse Properties.ProcessVariableOnRefresh OrElse Not pVariableContainer.Submitted Then
            If Not ShowVariableScreen(False, False) Then Return
        End If
        pSynchronize = True
        If iMode = BExSynchronizationMode.bxcSynchronizationModeAll Then NotifyNewResultSets(Nothing)
    End Sub

    ''' <summary>
    ''' Refreshes the data providers (all, or iDataProviders): they read their definitions, the
    ''' variables are submitted when asked or needed, then the data is read.
    ''' </summary>
    Public Sub Refresh(ByVal iSubmitVariables As Boolean, ByVal iShowVariableScreen As Boolean, ByVal iDoNotReadData As Boolean, _
                       ByVal iDataProviders As ArrayList, ByVal iNewThread As Boolean, ByVal iKeepMessages As Boolean)
        If Not iKeepMessages Then pMessages.ClearRenderMessages()
        If Not CommunicationFactory.Connected Then Return
        If Not RefreshDataProviders(AssignedDataProviders(iDataProviders)) Then Return
        pServerStateExists = True
        If iSubmitVariables OrElse iShowVariableScreen OrElse pVariableContainer.Neccessary OrElse Properties.ProcessVariableOnRefresh OrElse Not pVariableContainer.Submitted Then
            If Not ShowVariableScreen(iShowVariableScreen, False) Then Return
        End If
        pSynchronize = True
        FrontendUpdate(iNewThread, iDoNotReadData, iDataProviders)
    End Sub

    Private Function RefreshDataProviders(ByVal iDataProviders As IEnumerable) As Boolean
        Try
            For Each lDataProvider As BExDataProvider In iDataProviders
                lDataProvider.Refresh()
            Next
            Return True
        Catch ex As BExRfcRuntimeException
            pServerStateExists = False
            pSynchronize = False
            Return False
        Catch ex As BExRfcException
            Throw New BExConnectionLostException(ex, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Reads the data of the data providers (all, or iDataProviders) unless iDoNotReadData, and
    ''' hands the new result sets to their items. Messages that came up meanwhile are shown when
    ''' the user wants them displayed automatically.
    ''' </summary>
    Public Overridable Sub FrontendUpdate(Optional ByVal iNewThread As Boolean = False, Optional ByVal iDoNotReadData As Boolean = False, _
                                          Optional ByVal iDataProviders As ArrayList = Nothing)
        Dim lMessageCount As Integer = pMessages.Count
        If Not iDoNotReadData AndAlso CommunicationFactory.Connected Then
            Dim lOffline As List(Of BExDataProvider) = AssignedDataProviders(iDataProviders).FindAll(Function(d) Not d.Online)
            If Not RefreshDataProviders(lOffline) Then Return
            If lOffline.Count > 0 AndAlso Not pVariableContainer.Submitted Then ShowVariableScreen(False, False)
        End If
        NotifyNewResultSets(iDataProviders)
        If pMessages.Count > lMessageCount Then ShowNewMessages()
    End Sub

    ''' <summary>Shows the messages through the host's popup (closing one still open) when it displays them automatically.</summary>
    Private Sub ShowNewMessages()
        If Precalculation OrElse BExApiSession.UiFactory Is Nothing Then Return
        If pMessagePopup IsNot Nothing AndAlso pMessagePopup.Visible Then pMessagePopup.Close()
        pMessagePopup = BExApiSession.UiFactory.CreateMessagePopup(pMessages)
        If pMessagePopup.DisplayAutomatically Then pMessagePopup.ShowDialog()
    End Sub

    Private Sub NotifyNewResultSets(ByVal iDataProviders As ArrayList)
        For Each lItem As BExItem In pItems.ToArray
            If iDataProviders Is Nothing OrElse iDataProviders.Contains(lItem.DataProvider) Then
                Try
                    lItem.OnNewResultSet()
                Catch ex As BExItem.DeleteMe
                    pItems.Delete(lItem.Name)
                End Try
            End If
        Next
    End Sub

    Public Sub SetVariables(ByVal iVariables As DataTable, Optional ByVal iMode As BExVariables.BExStateMode = BExVariables.BExStateMode.ENTERED, _
                            Optional ByVal iDataProvider As String = Nothing)
        pVariableContainer.SetVariables(iVariables, iMode, iDataProvider)
    End Sub

    ''' <summary>
    ''' Gives the variables their values: with iForce the user enters them first, in the selector of each
    ''' variable's characteristic (Cancel submits nothing); then the entered values (or the defaults) are
    ''' submitted; returns whether they were accepted.
    ''' </summary>
    Public Function ShowVariableScreen(ByVal iForce As Boolean, ByVal iPersonalize As Boolean, Optional ByVal iDataProvider As Object = Nothing) As Boolean
        If iForce AndAlso Not Precalculation AndAlso BExApiSession.UiFactory IsNot Nothing Then
            For Each lVariable As BExVariable In pVariableContainer
                Dim lName As String = lVariable.InfoObject
                Dim lDimension As BExDimension = AssignedDataProviders().Select(Function(d) d.Request.Dimensions(lName)).FirstOrDefault(Function(d) d IsNot Nothing)
                If lDimension Is Nothing Then Continue For
                Dim lSelector As New selector.BExSelectorDialog.SelUIDialog(lDimension, lVariable.Values)
                If Not lSelector.ShowSelector Then Return False
                lVariable.Values = lSelector.FilterLines
            Next
        End If
        pVariableContainer.SubmitVariables(False, False)
        Return pVariableContainer.Submitted
    End Function

    ''' <summary>Whether all plan values are transferred; with iAsk the user may have them transferred.</summary>
    Public Function CheckPlanValuesTransferred(ByVal iAsk As Boolean) As Boolean
        Return BExPlanning.CheckTransferred(Me, iAsk)
    End Function

    ''' <summary>For cell formulas: the data provider's data cell of two structure members; with one member only, that member's text.</summary>
    Public Function BExGetCellData(ByVal iMemberX As String, ByVal iMemberY As String, ByVal iDataProvider As String) As Object
        Dim lDataProvider As BExDataProvider = pDataProviders.Item(iDataProvider)
        If iMemberX <> "" AndAlso iMemberY <> "" Then Return lDataProvider.GetCellDataFromXY(iMemberX, iMemberY)
        For Each lStructure As BExDimension In {lDataProvider.Request.Dimensions.Structure1, lDataProvider.Request.Dimensions.Structure2}
            If lStructure IsNot Nothing AndAlso lStructure.Members(iMemberX & iMemberY) IsNot Nothing Then Return lStructure.Members(iMemberX & iMemberY).Text
        Next
        Return Nothing
    End Function
#End Region

#Region "Render"
    ''' <summary>
    ''' Has the items (all, or iItems) draw themselves: BeforeRender, each item's OnRenderClearOldRange,
    ''' OnRender (forced in mode Full) and Rendered, AfterRender, then the exits. An item whose objects are gone
    ''' is deleted.
    ''' </summary>
    Public Sub Render(Optional ByVal iItems As ArrayList = Nothing, Optional ByVal iMode As BExRenderMode = BExRenderMode.Normal, _
                      Optional ByVal iParameter As Object = Nothing)
        Dim lItems As IEnumerable = If(iItems, CType(pItems.ToArray, IEnumerable))
        BeforeRender()
        Try
            For Each lItem As BExItem In lItems
                Try
                    lItem.OnRenderClearOldRange()
                    lItem.OnRender(iMode = BExRenderMode.Full)
                    lItem.RaiseRendered()
                Catch ex As BExItem.DeleteMe
                    pItems.Delete(lItem.Name)
                Catch ex As BExItem.CreationFailed
                    pMessages.AddRenderMessage(lItem.Name & ": " & ex.Message, BExMessage.MessageType.Error, "BExApplication.Render")
                End Try
            Next
        Finally
            AfterRender()
        End Try
        CallExit()
    End Sub
#End Region

#Region "Commands"
    ''' <summary>
    ''' The one entry for commands: the parameter's CMD picks who carries it out (planning first,
    ''' then the item named by ITEM_NAME, the data provider named by DATA_PROVIDER, the variables
    ''' or the application itself). See stubs/bwserver/README.md, "Engine commands".
    ''' </summary>
    Public Overridable Sub Process(ByVal iParameter As BExParameter)
        Dim lCommand As String = iParameter.Item("CMD").ToUpper
        Try
            If BExPlanning.Process(Me, iParameter) Then Return
            Select Case lCommand
                Case "SET_ITEM"
                    Try
                        pItems.Create(iParameter).PropertiesDialog()
                    Catch ex As BExItem.DeleteMe
                        pMessages.AddRenderMessage("Item " & iParameter.Item("ITEM_NAME") & " could not be placed", BExMessage.MessageType.Error, "BExApplication.Process")
                    End Try
                Case "SET_PROPERTIES"
                    Dim lItem As BExItem = pItems.Item(iParameter.Item("ITEM_NAME"))
                    If lItem Is Nothing Then
                        pMessages.AddRenderMessage("Item " & iParameter.Item("ITEM_NAME") & " does not exist", BExMessage.MessageType.Error, "BExApplication.Process")
                        Return
                    End If
                    lItem.SetAttributes(iParameter)
                    If lItem.DataProvider IsNot Nothing AndAlso lItem.DataProvider.IsAssigned Then FrontendUpdate(False, False, New ArrayList({lItem.DataProvider}))
                    Render(New ArrayList({lItem}), BExRenderMode.Full)
                Case "SET_DATA_PROVIDER"
                    SetDataProvider(iParameter)
                Case "RESET_DATA_PROVIDER", "SET_FILTER", "REMOVE_FILTER"
                    Dim lDataProvider As BExDataProvider = pDataProviders.Item(iParameter.Item("DATA_PROVIDER"))
                    If lDataProvider Is Nothing Then Return
                    ProcessDataProviderCommand(lDataProvider, lCommand, iParameter)
                    FrontendUpdate(False, False, New ArrayList({lDataProvider}))
                Case "ALLOW_DRAGDROP"
                    Properties.AllowDragAndDrop = True
                Case "DISABLE_DRAGDROP"
                    Properties.AllowDragAndDrop = False
                Case "TOGGLE_DRAGDROP"
                    Properties.AllowDragAndDrop = Not Properties.AllowDragAndDrop
                Case "SHOW_VARIABLE_SCREEN"
                    If ShowVariableScreen(True, iParameter.Item("PERSONALIZED") = "X") Then FrontendUpdate()
                Case Else
                    pMessages.AddRenderMessage("Command " & lCommand & " is not supported", BExMessage.MessageType.Error, "BExApplication.Process", "", "", True)
            End Select
        Catch ex As BExRfcRuntimeException
            pServerStateExists = False
            pSynchronize = False
        Catch ex As BExRfcException
            Throw New BExConnectionLostException(ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' SET_DATA_PROVIDER: creates the data provider DATA_PROVIDER when it is new and assigns the
    ''' QUERY (with INFOCUBE, GENUNIID) or the query view DATA_PROVIDER_ID; with neither it is
    ''' removed. RQV, PROFF and CELL_LIMIT set its options.
    ''' </summary>
    Private Sub SetDataProvider(ByVal iParameter As BExParameter)
        Dim lName As String = iParameter.Item("DATA_PROVIDER")
        Dim lDataProvider As BExDataProvider = pDataProviders.Item(lName)
        If iParameter.Item("QUERY") = "" AndAlso iParameter.Item("DATA_PROVIDER_ID") = "" Then
            If lDataProvider IsNot Nothing Then pDataProviders.Remove(lName)
            Return
        End If
        If lDataProvider Is Nothing Then lDataProvider = pDataProviders.Add(lName)
        If iParameter.Item("QUERY") <> "" Then
            lDataProvider.AssignQuery(iParameter.Item("QUERY"), iParameter.Item("INFOCUBE"), "", iParameter.Item("GENUNIID"))
        Else
            lDataProvider.AssignView(iParameter.Item("DATA_PROVIDER_ID"))
        End If
        If iParameter.Exist("RQV") Then lDataProvider.SetReferenceQueryView(iParameter.Item("RQV") = "X")
        If iParameter.Exist("PROFF") Then lDataProvider.SetProvideResultOffline(iParameter.Item("PROFF") = "X")
        If iParameter.Exist("CELL_LIMIT") Then lDataProvider.SetCellLimit(iParameter.Item("CELL_LIMIT"))
        If CommunicationFactory.Connected Then RefreshDataProviders(New BExDataProvider() {lDataProvider})
    End Sub

    ''' <summary>
    ''' RESET_DATA_PROVIDER (back to the query's start, or to the QUERY / DATA_PROVIDER_ID given),
    ''' SET_FILTER (FILTER_IOBJNM to the values FILTER_VALUE_EXT), REMOVE_FILTER (FILTER_IOBJNM).
    ''' </summary>
    Private Sub ProcessDataProviderCommand(ByVal iDataProvider As BExDataProvider, ByVal iCommand As String, ByVal iParameter As BExParameter)
        Select Case iCommand
            Case "RESET_DATA_PROVIDER"
                If iParameter.Item("DATA_PROVIDER_ID") <> "" Then
                    iDataProvider.AssignView(iParameter.Item("DATA_PROVIDER_ID"))
                ElseIf iParameter.Item("QUERY") <> "" Then
                    iDataProvider.ResetDataprovider(iParameter.Item("QUERY"), iParameter.Item("INFOCUBE"), -1, "")
                Else
                    iDataProvider.Request.Reset()
                End If
            Case "SET_FILTER", "REMOVE_FILTER"
                For Each lEntry As DictionaryEntry In iParameter.ItemList("FILTER_IOBJNM")
                    Dim lDimension As BExDimension = iDataProvider.Request.Dimensions.Item(CStr(lEntry.Value))
                    If lDimension Is Nothing Then Continue For
                    If iCommand = "REMOVE_FILTER" Then
                        lDimension.Filters.RemoveFilter()
                    Else
                        lDimension.Filters.SetFilterValuesExt(iParameter.Item("FILTER_VALUE_EXT", CInt(lEntry.Key)).Split(";"c), False)
                    End If
                Next
        End Select
    End Sub
#End Region

#Region "Design"
    ''' <summary>
    ''' The application's design: properties, data providers (all, or the ones in iDataProviders)
    ''' with their navigation state, the variables (iWithVariables) and the items.
    ''' </summary>
    Public Function Serialize(ByVal iWithVariables As Boolean, ByVal iWithResultData As Boolean, ByVal iAllowFile As Boolean, _
                              ByVal iDataProviders As Object) As BExDeSer_Page
        Dim lPage As New BExDeSer_Page
        lPage.Properties = pProperties.Serialize
        Dim lDataProviders As New List(Of BExDeSer_DataProvider)
        For Each lDataProvider As BExDataProvider In If(CType(iDataProviders, IEnumerable), pDataProviders)
            lDataProviders.Add(BExDeSer_DataProvider.FromDataProvider(lDataProvider))
        Next
        lPage.DataProviders = lDataProviders.ToArray
        If iWithVariables Then lPage.VariableContainer = pVariableContainer.Serialize
        Dim lItems As New List(Of BExDeSer_Item)
        For Each lItem As BExItem In pItems.ToArray
            Dim lDeSer As BExDeSer_Item = lItem.Serialize
            If lDeSer.Properties IsNot Nothing Then lItems.Add(lDeSer)
        Next
        lPage.Items = lItems.ToArray
        Return lPage
    End Function

    ''' <summary>
    ''' The design as a string: XML, or with UseCompression its GZip in Base64. With iAllowFile a
    ''' design longer than cInlineLimit characters is written to BExUtil.Temp\MetaData.txt (the XML
    ''' declaration on the first line, the rest after it) and the file's path is returned.
    ''' </summary>
    Public Shared Function SerializeApplication(ByVal iApplication As BExApplication, ByVal iWithVariables As Boolean, ByVal iWithResultData As Boolean, _
                                                ByVal iAllowFile As Boolean, ByVal iDataProviders As Object) As String
        Dim lText As String = BExDeSer_Page.ToText(iApplication.Serialize(iWithVariables, iWithResultData, iAllowFile, iDataProviders), iApplication.UseCompression)
        If iAllowFile AndAlso lText.Length > cInlineLimit Then
            Dim lFileName As String = BExUtil.Temp & "\MetaData.txt"
            Dim lLineEnd As Integer = lText.IndexOf("?>") + 2
            IO.File.WriteAllText(lFileName, If(iApplication.UseCompression, lText, lText.Substring(0, lLineEnd) & vbLf & lText.Substring(lLineEnd).TrimStart))
            Return lFileName
        End If
        Return lText
    End Function

    Private Const cInlineLimit As Integer = 32700

    ''' <summary>The design as a string, always returned inline.</summary>
    Public Shared Function SerializeApplicationOffline(ByVal iApplication As BExApplication, ByVal iWithVariables As Boolean, ByVal iWithResultData As Boolean) As String
        Return BExDeSer_Page.ToText(iApplication.Serialize(iWithVariables, iWithResultData, False, Nothing), iApplication.UseCompression)
    End Function

    ''' <summary>Reads a design written by SerializeApplication (plain or compressed).</summary>
    Public Shared Function DeSerializeApplication(ByVal iText As String) As BExDeSer_Page
        Return BExDeSer_Page.FromText(iText)
    End Function

    ''' <summary>
    ''' Builds the application from a stored design: its properties, data providers (offline,
    ''' with their navigation state), variables and items. The application is then in analysis mode;
    ''' a design the host stored compressed (PageDefinition) is stored compressed again.
    ''' </summary>
    Public Sub CreateFromDeSer(ByVal iPage As BExDeSer_Page)
        pProperties.Deserialize(iPage.Properties)
        pProperties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Analysis
        If iPage.DataProviders IsNot Nothing Then
            For Each lDeSer As BExDeSer_DataProvider In iPage.DataProviders
                lDeSer.ToDataProvider(Me)
            Next
        End If
        If iPage.VariableContainer IsNot Nothing Then pVariableContainer.Deserialize(iPage.VariableContainer)
        If iPage.Items IsNot Nothing Then
            For Each lDeSer As BExDeSer_Item In iPage.Items
                Try
                    pItems.Create(BExDeSer_Item.ToParameter(lDeSer))
                Catch ex As BExItem.DeleteMe
                    Trace.WriteLine("BExApplication.CreateFromDeSer: item " & lDeSer.Name & " dropped")
                Catch ex As BExItem.CreationFailed
                    pMessages.AddRenderMessage(lDeSer.Name & ": " & ex.Message, BExMessage.MessageType.Error, "BExApplication.CreateFromDeSer")
                End Try
            Next
        End If
        Dim lStored As String = PageDefinition
        If lStored IsNot Nothing AndAlso Not lStored.TrimStart.StartsWith("<") Then pUseCompression = True
    End Sub

    ''' <summary>Copies an Excel style (its font, interior and borders) into the theme's style of the same name.</summary>
    Public Sub UpdateThemeFromStyle(ByVal iTheme As common.BExTheme, ByVal iStyle As Object)
        Dim lIndex As common.BExTheme.BExStyle
        If Not [Enum].TryParse(CStr(iStyle.Name), True, lIndex) Then Return
        Dim lSemantic As New common.BExSemanticStyle
        lSemantic.Indent = If(CBool(iStyle.AddIndent), 1, 0)
        lSemantic.ColorIndex = CInt(iStyle.Interior.ColorIndex)
        SetColor(lSemantic.BackColor, iStyle.Interior.Color)
        lSemantic.Font.FontName = CStr(iStyle.Font.Name)
        lSemantic.Font.Size = CInt(iStyle.Font.Size)
        lSemantic.Font.Bold = CBool(iStyle.Font.Bold)
        lSemantic.Font.Italic = CBool(iStyle.Font.Italic)
        lSemantic.Font.SubScript = CBool(iStyle.Font.Subscript)
        lSemantic.Font.SuperScript = CBool(iStyle.Font.Superscript)
        lSemantic.Font.UnderlineStyle = CInt(iStyle.Font.Underline)
        lSemantic.Font.ColorIndex = CInt(iStyle.Font.ColorIndex)
        SetColor(lSemantic.Font.ForeColor, iStyle.Font.Color)
        Dim lBorders() As common.BExSemanticStyle.BExBorder = {lSemantic.LeftBorder, lSemantic.TopBorder, lSemantic.BottomBorder, lSemantic.RightBorder}
        For lEdge As Integer = 7 To 10
            lBorders(lEdge - 7).ColorIndex = CInt(iStyle.Borders(lEdge).ColorIndex)
            lBorders(lEdge - 7).Type = CInt(iStyle.Borders(lEdge).LineStyle)
            SetColor(lBorders(lEdge - 7), iStyle.Borders(lEdge).Color)
        Next
        If iTheme.Styles Is Nothing OrElse iTheme.Styles.Length <= lIndex Then ReDim Preserve iTheme.Styles(lIndex)
        iTheme.Styles(lIndex) = lSemantic
    End Sub

    Private Shared Sub SetColor(ByVal cColor As common.BExSemanticStyle.BExColor, ByVal iRgb As Object)
        Dim lRgb As Integer = CInt(iRgb)
        cColor.Red = lRgb And &HFF
        cColor.Green = (lRgb >> 8) And &HFF
        cColor.Blue = (lRgb >> 16) And &HFF
    End Sub
#End Region

#Region "Dispose"
    Public Sub Dispose()
        If pDisposed Then Return
        pDisposed = True
        OnDispose()
    End Sub

    ''' <summary>Releases the items and stops listening to the connection.</summary>
    Protected Overridable Sub OnDispose()
        For Each lItem As BExItem In pItems.ToArray
            lItem.Dispose()
        Next
        RemoveHandler CommunicationFactory.MainConnectionChanged, AddressOf CommunicationFactory_MainConnectionChanged
    End Sub
#End Region

End Class
