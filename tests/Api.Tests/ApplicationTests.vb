Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication

''' <summary>
''' The application core as the add-in joins it: BExExcelApplication derives from BExApplication (here
''' TestApplication) and its items from BExItem (here TestItem, created by name through SET_ITEM); the
''' backend is the stand-in (stubs/bwserver) reached through the RFC connector stand-in.
''' </summary>
Public Class ApplicationTests
    Implements IDisposable

    ''' <summary>An add-in item: keeps a CAPTION attribute and logs what the application calls.</summary>
    Public Class TestItem
        Inherits BExItem

        ''' <summary>
        ''' Set by SetAttributes from the CAPTION parameter and written out by GetAttributes, so it
        ''' survives a store and read-back.
        ''' </summary>
        Public Caption As String = ""

        Public Overrides Sub PropertiesDialog(Optional ByVal iForceShow As Boolean = False)
            ' Only logs the call; Process_SetProperties expects SET_ITEM to reach it exactly once
            ' for each new item.
            CType(Application, TestApplication).Log.Add("Properties " & Name)
        End Sub

        Protected Overrides Sub SetAttributes(ByVal iParameter As BExParameter)
            MyBase.SetAttributes(iParameter)
            ' CAPTION is optional: a parameter without it leaves the caption as it was.
            If iParameter.Exist("CAPTION") Then Caption = iParameter("CAPTION")
        End Sub

        Protected Overrides Function GetAttributes() As BExDeSer_ItemProp()
            ' The base attributes come first and CAPTION is appended last, which LargeDesign
            ' relies on when it reads Properties.Last.
            Dim lList As New List(Of BExDeSer_ItemProp)(MyBase.GetAttributes())
            Dim lCaption As BExDeSer_ItemProp
            ' The property is declared without New and filled field by field, so BExDeSer_ItemProp
            ' has to be a value type.
            lCaption.Name = "CAPTION"
            lCaption.Value = Caption
            lList.Add(lCaption)
            Return lList.ToArray
        End Function

        Protected Overrides Sub Create(ByVal iParameter As BExParameter)
            MyBase.Create(iParameter)
            ' The base creation runs first, then the item's own attributes are read from the same
            ' parameter.
            SetAttributes(iParameter)
        End Sub

        Protected Overrides Sub OnRender(Optional ByVal iForceRendering As Boolean = False)
            ' A forced render is logged with " forced", so tests can tell it apart from a normal
            ' render.
            CType(Application, TestApplication).Log.Add("Render " & Name & If(iForceRendering, " forced", ""))
        End Sub
    End Class

    ''' <summary>The add-in's application: its item classes are in its own assembly.</summary>
    Public Class TestApplication
        Inherits BExApplication

        ''' <summary>
        ''' Records hooks and item calls in order, so tests compare exact sequences.
        ''' </summary>
        Public ReadOnly Log As New List(Of String)

        Public Sub New()
            MyBase.New(False)
        End Sub

        Public Overrides ReadOnly Property ExecutingAssembly As Reflection.Assembly
            Get
                ' Classes named by RENDER_CLASS are looked up in this assembly, which is how
                ' SET_ITEM can create a TestItem by name.
                Return GetType(TestItem).Assembly
            End Get
        End Property

        Protected Overrides Sub BeforeRender()
            ' Together with AfterRender it brackets the item renders, as the logged sequence
            ' shows.
            Log.Add("BeforeRender")
        End Sub

        Protected Overrides Sub AfterRender()
            Log.Add("AfterRender")
        End Sub
    End Class

    Public Sub New()
        ' A fresh, uniquely named temporary folder per test instance means the files the backend
        ' writes start out empty for every test.
        Environment.SetEnvironmentVariable("BWSERVER_STORE", IO.Path.Combine(IO.Path.GetTempPath, "bwserver-test-" & Guid.NewGuid.ToString("N")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Logging off in Dispose ends the connection even when a test fails after LogOn.
        CommunicationFactory.LogOff()
    End Sub

    Private Shared Sub LogOn(Optional ByVal iKeepStatistics As Boolean = False)
        ' The last argument switches statistics recording, which StatisticSteps turns off and then
        ' on.
        Assert.True(CommunicationFactory.LogOnFromVBA(False, "DEMO", "welcome", "BWD", "localhost", 0, "001", "EN", "", "", iKeepStatistics))
    End Sub

    Private Shared Function Command(ByVal ParamArray iNamesAndValues() As String) As BExParameter
        Dim lParameter As New BExParameter
        ' The arguments come in name/value pairs; an odd count makes the read of the missing value
        ' throw.
        For lIndex As Integer = 0 To iNamesAndValues.Length - 1 Step 2
            lParameter.Add(iNamesAndValues(lIndex), iNamesAndValues(lIndex + 1))
        Next
        Return lParameter
    End Function

    Private Shared Sub AddItem(ByVal iApplication As BExApplication, ByVal iName As String, ByVal iCaption As String)
        ' SET_ITEM names the assembly and the class to create and passes the remaining parameters
        ' (item name, DP_1, CAPTION) on to the new item.
        iApplication.Process(Command("CMD", "SET_ITEM", "RENDER_ASSEMBLY", "BExAddin", "RENDER_CLASS", GetType(TestItem).FullName,
                                     "ITEM_NAME", iName, "DATA_PROVIDER", "DP_1", "CAPTION", iCaption))
    End Sub

    ''' <summary>The stored design with the request handles left out (a reopened request gets a new one).</summary>
    Private Shared Function Design(ByVal iApplication As BExApplication) As String
        ' SerializeApplicationOffline produces the design without going online, and the regex
        ' removes each HANDLE element together with its content.
        Return Text.RegularExpressions.Regex.Replace(BExApplication.SerializeApplicationOffline(iApplication, True, False), "<HANDLE>\w*</HANDLE>", "")
    End Function

    <Fact>
    Public Sub WorkbookDesign_StoredAndReadBack_IsTheSameDesign()
        LogOn()
        Dim lApplication As New TestApplication
        ' A data provider, a filter with external value DE on ZCOUNTRY and a grid item make up the
        ' design that has to survive the round trip.
        lApplication.Process(Command("CMD", "SET_DATA_PROVIDER", "DATA_PROVIDER", "DP_1", "QUERY", "ZSALES_Q01", "CELL_LIMIT", "500"))
        lApplication.Process(Command("CMD", "SET_FILTER", "DATA_PROVIDER", "DP_1", "FILTER_IOBJNM", "ZCOUNTRY", "FILTER_VALUE_EXT", "DE"))
        AddItem(lApplication, "GRID_1", "Sales")
        lApplication.Properties.RefreshWBOnOpen = True
        lApplication.Properties.Theme = "Corporate"
        lApplication.Description = "Sales workbook"
        Dim lDesign As String = Design(lApplication)
        Assert.Contains(">DE<", lDesign)

        For Each lCompress As Boolean In {False, True}
            lApplication.UseCompression = lCompress
            Dim lStored As String = BExApplication.SerializeApplication(lApplication, True, False, True, Nothing)
            ' Uncompressed output is XML text beginning with the declaration, compressed output is
            ' not, which is how the flag is checked.
            Assert.Equal(lCompress, Not lStored.StartsWith("<?xml"))

            ' The workbook is opened again: the design comes back before the data provider is online.
            Dim lOpened As New TestApplication
            lOpened.CreateFromDeSer(BExApplication.DeSerializeApplication(lStored))
            ' The comparison is made before going online, so the stored navigation must be
            ' restored without the backend.
            Assert.Equal(lDesign, Design(lOpened))
            Assert.Equal("Sales", CType(lOpened.Items("GRID_1"), TestItem).Caption)
            Assert.Equal("ZSALES_Q01", lOpened.Items("GRID_1").DataProvider.Query)
            Assert.True(lOpened.Properties.RefreshWBOnOpen)
            Assert.Equal(BExApplicationProperties.BExApplicationMode.Analysis, lOpened.Properties.ApplicationMode)

            ' Refreshed, the navigation (the filter) stands again on the query read from the backend.
            lOpened.Synchronize = True
            ' Setting Synchronize brings the data provider online; the design, DE filter included,
            ' must stay the same afterwards.
            Assert.True(lOpened.Items("GRID_1").DataProvider.Online)
            Assert.Equal(lDesign, Design(lOpened))
        Next
    End Sub

    <Fact>
    Public Sub LargeDesign_GoesToTheTemporaryFile()
        Dim lApplication As New TestApplication
        ' A 40000-character caption makes the design large enough that SerializeApplication
        ' returns the path of MetaData.txt in the temp folder instead of the XML.
        AddItem(lApplication, "GRID_1", New String("x"c, 40000))
        Dim lFile As String = BExApplication.SerializeApplication(lApplication, True, False, True, Nothing)
        Assert.Equal(BExUtil.Temp & "\MetaData.txt", lFile)
        ' The file holds the XML declaration and the page on separate lines; joined, they read
        ' back into a design whose last property is the full caption.
        Dim lLines() As String = IO.File.ReadAllLines(lFile)
        Assert.StartsWith("<?xml", lLines(0))
        Assert.StartsWith("<PAGE", lLines(1))
        Assert.Equal(40000, BExApplication.DeSerializeApplication(String.Join("", lLines)).Items(0).Properties.Last.Value.Length)
    End Sub

    <Fact>
    Public Sub Process_SetProperties_GoesToTheNamedItemAndRendersIt()
        Dim lApplication As New TestApplication
        AddItem(lApplication, "GRID_1", "One")
        AddItem(lApplication, "GRID_2", "Two")
        ' Each SET_ITEM opened the properties of its new item once, in creation order.
        Assert.Equal({"Properties GRID_1", "Properties GRID_2"}, lApplication.Log)
        lApplication.Log.Clear()

        lApplication.Process(Command("CMD", "SET_PROPERTIES", "ITEM_NAME", "GRID_2", "CAPTION", "Changed"))
        Assert.Equal("One", CType(lApplication.Items("GRID_1"), TestItem).Caption)
        Assert.Equal("Changed", CType(lApplication.Items("GRID_2"), TestItem).Caption)
        ' SET_PROPERTIES changes only GRID_2 and renders only that item, forced, between
        ' BeforeRender and AfterRender.
        Assert.Equal({"BeforeRender", "Render GRID_2 forced", "AfterRender"}, lApplication.Log)

        lApplication.Process(Command("CMD", "SET_PROPERTIES", "ITEM_NAME", "GRID_9", "CAPTION", "Lost"))
        ' An unknown item name adds exactly one error message instead of throwing.
        Assert.Equal(BExMessage.MessageType.Error, lApplication.Messages.Cast(Of BExMessage).Single.MsgTy)
    End Sub

    <Fact>
    Public Sub Messages_Collected_WorstTypeReported()
        Dim lApplication As New TestApplication
        Assert.Equal(BExMessageProvider.BExMessageType.None, lApplication.Messages.WorstMessageType)
        lApplication.Messages.AddRenderMessage("Check the range", BExMessage.MessageType.Warning, "Test", "127", "RSR_EXCEL_RUNTIME", True)
        ' The identical second warning is not stored again: after the unknown command adds an
        ' error, the count is 2, one warning and one error.
        lApplication.Messages.AddRenderMessage("Check the range", BExMessage.MessageType.Warning, "Test", "127", "RSR_EXCEL_RUNTIME", True)
        Assert.Equal(BExMessageProvider.BExMessageType.Warning, lApplication.Messages.WorstMessageType)
        lApplication.Process(Command("CMD", "NO_SUCH_COMMAND"))
        Assert.Equal(2, lApplication.Messages.Count)
        Assert.Equal(BExMessageProvider.BExMessageType.Error, lApplication.Messages.WorstMessageType)
        ' ClearRenderMessages empties the whole list here, the error from Process included.
        lApplication.Messages.ClearRenderMessages()
        Assert.Equal(0, lApplication.Messages.Count)

        ' A backend reply's message table: the one-letter types map onto the message types.
        Dim lTable As New RSR_XLS_RFC.BICS_PROV_T_MESSAGE
        ' The types S, A and W map to Success, Termination and Warning; the worst of the three is
        ' Termination.
        For Each lType As String In {"S", "A", "W"}
            lTable.Add(New RSR_XLS_RFC.BICS_PROV_MESSAGE With {.Msgty = lType, .Msgid = "RSR", .Msgno = "001", .Text = lType})
        Next
        Dim lMessages As New BExMessages(lTable)
        Assert.Equal(New BExMessage.MessageType() {BExMessage.MessageType.Success, BExMessage.MessageType.Termination, BExMessage.MessageType.Warning},
                     lMessages.Cast(Of BExMessage).Select(Function(m) m.MsgTy).ToArray)
        Assert.Equal(BExMessageProvider.BExMessageType.Termination, lMessages.WorstMessageType)
    End Sub

    <Fact>
    Public Sub StatisticSteps_Collected_ClosedToTheBackend()
        ' StatisticInfo is the shared list of events, held across LogOn and LogOff, so its Count
        ' shows what was collected.
        Dim lEvents As IList = CType(BExApplication.StatisticInfo, IList)
        LogOn(False)
        BExApplication.AddStatisticInfo1(BExApplication.BExStatisticEventID.OverallProcessingStep, BExApplication.BExStatisticHandleType.Action, 0, "OpenWorkbook", 0, 0)
        ' With statistics off, AddStatisticInfo1 collects nothing.
        Assert.Equal(0, lEvents.Count)
        CommunicationFactory.LogOff()

        LogOn(True)
        BExApplication.AddStatisticInfo1(BExApplication.BExStatisticEventID.OverallProcessingStep, BExApplication.BExStatisticHandleType.Action, 0, "OpenWorkbook", 0, 0)
        BExApplication.AddStatisticInfo1(BExApplication.draw_total.open_workbook, BExApplication.BExStatisticHandleType.undefined, 2.5D, "Sales", 7, 1024)
        Assert.Equal(2, lEvents.Count)
        ' StatisticStepClose empties the list; the backend store then has one line for user DEMO
        ' per collected event, 2 in all.
        CommunicationFactory.RSR_XLS_RFC.StatisticStepClose(BExApplication.StatisticInfo, Nothing)
        Assert.Equal(0, lEvents.Count)
        Dim lStored As String() = IO.File.ReadAllLines(IO.Path.Combine(Environment.GetEnvironmentVariable("BWSERVER_STORE"), "0BWTC_STAT.facts.txt"))
        Assert.Equal(2, lStored.Count(Function(l) l.StartsWith("DEMO" & vbTab)))
    End Sub

End Class
