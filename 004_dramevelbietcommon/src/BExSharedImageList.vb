Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The add-in's shared pictures and cursors. Every picture is the one blank placeholder image
''' (BExBlankImage.png, embedded); the image lists hold it at every index the add-in uses.
''' </summary>
Public Class BExSharedImageList

    ''' <summary>The add-in's dialogs address the lists by index up to 450.</summary>
    Private Const cImageCount As Integer = 451
    ''' <summary>
    ''' The embedded BExBlankImage.png, read once when the type is first used; every picture of the
    ''' class is decoded from these bytes. Without that resource, GetManifestResourceStream returns
    ''' Nothing and the copy in ReadBlank throws during type initialization.
    ''' </summary>
    Private Shared ReadOnly mBlank As Byte() = ReadBlank()
    ''' <summary>
    ''' Built on the first read of SmallImageList or LargeImageList and kept for the life of the
    ''' process.
    ''' </summary>
    Private Shared mSmallImageList As ImageList
    Private Shared mLargeImageList As ImageList

    ''' <summary>Picture indexes; 0 stands for no picture.</summary>
    Public Enum BExImage
        ''' <summary>
        ''' The values run from 1 to 181 without gaps, except where an alias takes the place of a
        ''' member: 23 and 105 have no name of their own.
        ''' </summary>
        AddinMessageList = 1
        AlleVariablenzuruecks = 2
        BExImage34 = 3
        BEx_Button_Designmode = 4
        Bearbeiten_Navibarinhalt = 5
        BezugswertAnzeigen = 6
        BezugswertKopieren = 7
        BezugswertSetzen = 8
        BookMark_Menu = 9
        Cancel = 10
        ChangeVariables = 11
        CollapseHierarchy = 12
        ConditionItem = 13
        Connection = 14
        CopySheet = 15
        Daten_lokal_speichern = 16
        Datenoffline_speichern = 17
        DesignMode = 18
        DesignNavigationBlockIcon = 19
        DocumentURL = 20
        Dokumentbibliotheksweb = 21
        Dokumentweb = 22
        ''' <summary>
        ''' Drill has the value of ExpandHierarchy (28), so both give the same FileName. CType(23,
        ''' BExImage) still works, but ToString gives "23", so FileName returns "23.png".
        ''' </summary>
        Drill = ExpandHierarchy
        DropDownBox = 24
        Einstellungen = 25
        EtRadarScreen = 26
        ExceptionActivate = 27
        ExpandHierarchy = 28
        Externesmodell = 29
        FavoriteBook = 30
        Filter = 31
        Filter_Setting_16 = 32
        FreigabeSperre = 33
        GlobalSettings = 34
        GridDocument = 35
        GridSortASC = 36
        GridSortDESC = 37
        Help = 38
        Hilfe = 39
        Hinzufügen = 40
        IcnItemButton = 41
        IcnItemCheckbox = 42
        IcnItemCondition = 43
        IcnItemDropdown = 44
        IcnItemExcpt = 45
        IcnItemFilter = 46
        IcnItemGrid = 47
        IcnItemMessages = 48
        IcnItemRadiobuttonGrp = 49
        IcnItemTextelement = 50
        IcnToolDiscoClient = 51
        IcnToolHelp = 52
        IcnToolInstConn = 53
        IcnToolOpen = 54
        IcnToolRefresh = 55
        IcnToolRefreshFilter = 56
        IcnToolSave = 57
        IcnToolTools = 58
        IcnToolWorkbookSettings = 59
        Info = 60
        InsertControlButton = 61
        InsertControlCheckBox = 62
        InsertControlConditions = 63
        InsertControlDropdown = 64
        InsertControlExceptions = 65
        InsertControlFilter = 66
        InsertControlGrid = 67
        InsertControlNavigation = 68
        InsertControlRadioButton = 69
        InsertControlText = 70
        Login = 71
        LoginoffMenu = 72
        NavigationBlockColumnIcon = 73
        NavigationBlockFilterIcon = 74
        NavigationBlockRowIcon = 75
        NavigationBlockUndoFilterIcon = 76
        NavigationBlockUpIcon = 77
        Navigieren_an = 78
        Navimodus_beenden = 79
        OpenQuery = 80
        OpenWorkbook = 81
        Open_Query = 82
        Open_Workbook = 83
        Open_group = 84
        PropertiesFilter = 85
        RADIO = 86
        Refresh = 87
        SaveWorkbook = 88
        SaveWorkbookAs = 89
        Save_Workbook = 90
        Save_Workbook_As = 91
        Save_Workbook_Template = 92
        ShapeCheckBox = 93
        ShowMessages = 94
        Sperren = 95
        StatusError = 96
        StatusFine = 97
        StatusTermination = 98
        StatusWarning = 99
        SteckbrieflisteausBW = 100
        Suchen = 101
        SymbolException = 102
        Tabellen_und_Formatvorlagen = 103
        TextElement = 104
        ''' <summary>
        ''' UnDrill equals CollapseHierarchy (12); 105 is left without a member.
        ''' </summary>
        UnDrill = CollapseHierarchy
        Value_Selector = 106
        Variable_Setzen = 107
        Variablebearbeiten = 108
        Variablebearbeiten_Excel = 109
        Vorherige_Maßnahme = 110
        Works = 111
        bexMsgError = 112
        msappAddObservationUnitConditions = 113
        msappAnalysisToolbarExportDataTargetChecked = 114
        msappAnalysisToolbarExtrasChecked = 115
        msappAnalysisToolbarFileChecked = 116
        msappAnalysisToolbarHelpChecked = 117
        msappAnalysisToolbarImportExportChecked = 118
        msappAnalysisToolbarNoChecked = 119
        msappAnalysisToolbarYesChecked = 120
        msappAppendBookmarks = 121
        msappAppendCharacteristicrelationships = 122
        msappAppendRow = 123
        msappBack = 124
        msappBackWithMap = 125
        msappBarChart = 126
        msappBookmarkOptionNewTab = 127
        msappBookmarkOptionNewTabChecked = 128
        msappBookmarkTab = 129
        msappChangeLocal = 130
        msappChangeObservationUnit = 131
        msappChangeObservationUnitArrangeDimensions = 132
        msappChangeObservationUnitAttributeDetails = 133
        msappChangeObservationUnitFilter = 134
        msappChangeObservationUnitFilterCharacteristics = 135
        msappChangeObservationUnitFilterMeasures = 136
        msappChangePrimaryObservableAttributeGroup = 137
        msappChangePrimaryObservationUnit = 138
        msappClearObservationUnitFilter = 139
        msappControlCross = 140
        msappControlCross2 = 141
        msappControlCross3 = 142
        msappControlCross4 = 143
        msappControlCross5 = 144
        msappDataview = 145
        msappEnableCrosstabView = 146
        msappEnableGraphicView = 147
        msappExpandLevelwise = 148
        msappFavouriteBook = 149
        msappFitToPage = 150
        msappGraphic = 151
        msappHelp = 152
        msappInfo = 153
        msappInfoNotAvailable = 154
        msappInsertMapARS = 155
        msappInsertRow = 156
        msappJumpTo = 157
        msappLineChart = 158
        msappLoginOffEnabled = 159
        msappMasterData = 160
        msappNavigationStepSelectEnabled = 161
        msappNewBookmark = 162
        msappNext = 163
        msappPieChart = 164
        msappRearrangeObservationUnitScope = 165
        msappSapMenu = 166
        msappSetDefault = 167
        msappStepBack = 168
        msappWorkThreadCloseBook = 169
        msappWorkThreadCloseBookEnabled = 170
        msappWorkThreadOpenBookChecked = 171
        msappWorkThreadSaveBook = 172
        msappWorkThreadSaveBookAs = 173
        msappWorkThreadSaveBookAsEnabled = 174
        msappWorkThreadSaveBookEnabled = 175
        msappWorkThreadTemplateOpenNewTab = 176
        msappWorkThreadTemplateOpenNewTabEnabled = 177
        msappWorkWithBook = 178
        msappZoomOut = 179
        skItem = 180
        vorherige_Variable = 181
    End Enum

    ''' <summary>
    ''' Eight cursors, with No being 0; Cursor gives them only two distinct system cursors.
    ''' </summary>
    Public Enum BExCursor
        No
        DragRow
        DragCol
        DragExclude
        DragFilter
        DragRemove
        DragMove
        DragPlace
    End Enum

    ''' <summary>Indexes of the button icons in SmallImageList.</summary>
    Public Enum BExSharedImageListIconIndex
        ''' <summary>
        ''' Create is 1 and the rest count on, from Delete 2 up to ArrowDownTotal 6. SmallImageList
        ''' holds the blank picture at those indexes too.
        ''' </summary>
        Create = 1
        Delete
        ArrowUp
        ArrowDown
        ArrowUpTotal
        ArrowDownTotal
    End Enum

    ''' <summary>
    ''' Copies the resource into a byte array, so the resource stream can be closed here while later
    ''' streams are made from the bytes.
    ''' </summary>
    Private Shared Function ReadBlank() As Byte()
        Using lStream As Stream = GetType(BExSharedImageList).Assembly.GetManifestResourceStream("BExBlankImage.png"),
              lCopy As New MemoryStream
            lStream.CopyTo(lCopy)
            Return lCopy.ToArray
        End Using
    End Function

    ''' <summary>
    ''' iImage is not used. Each call returns a new read-only MemoryStream over the shared bytes, so
    ''' no caller can change mBlank through it, and the caller owns the stream.
    ''' </summary>
    Public Shared Function ImageStream(ByVal iImage As BExImage) As Stream
        Return New MemoryStream(mBlank, False)
    End Function

    ''' <summary>
    ''' A new Image on each call. Image.FromStream needs its stream open for the image's lifetime,
    ''' which is why the stream from ImageStream is not disposed here.
    ''' </summary>
    Public Shared Function Image(ByVal iImage As BExImage) As System.Drawing.Image
        Return System.Drawing.Image.FromStream(ImageStream(iImage))
    End Function

    ''' <summary>The file name under which the picture is saved and recognised again.</summary>
    Public Shared Function FileName(ByVal iImage As BExImage) As String
        ' Enum.ToString gives the member name, e.g. Cancel gives "Cancel.png"; a value with no
        ' member gives its number, e.g. 23 gives "23.png".
        Return iImage.ToString & ".png"
    End Function

    ''' <summary>
    ''' Only BExCursor.No gets its own system cursor; every other value falls through to
    ''' Cursors.Hand.
    ''' </summary>
    Public Shared Function Cursor(ByVal iCursor As BExCursor) As System.Windows.Forms.Cursor
        If iCursor = BExCursor.No Then Return Cursors.No
        Return Cursors.Hand
    End Function

    ''' <summary>
    ''' 16 by 16 pixels. The list is created once on first read, so later changes to it are seen by
    ''' every user of the property.
    ''' </summary>
    Public Shared ReadOnly Property SmallImageList As ImageList
        Get
            If mSmallImageList Is Nothing Then mSmallImageList = NewImageList(16)
            Return mSmallImageList
        End Get
    End Property

    ''' <summary>
    ''' The same 451 blank pictures as SmallImageList, at 32 by 32 pixels, in a list of its own.
    ''' </summary>
    Public Shared ReadOnly Property LargeImageList As ImageList
        Get
            If mLargeImageList Is Nothing Then mLargeImageList = NewImageList(32)
            Return mLargeImageList
        End Get
    End Property

    ''' <summary>
    ''' Sets ImageSize before adding, so each blank picture is scaled to iSize by iSize. Adds
    ''' cImageCount pictures at indexes 0 to 450. Index 0, which BExImage reserves for no picture,
    ''' also holds the blank, and 450 lies well above the largest BExImage value, 181.
    ''' </summary>
    Private Shared Function NewImageList(ByVal iSize As Integer) As ImageList
        Dim lList As New ImageList
        lList.ImageSize = New Size(iSize, iSize)
        For i As Integer = 0 To cImageCount - 1
            ' CType accepts any integer, named or not, and Image decodes a fresh copy of the blank
            ' for each of the 451 indexes.
            lList.Images.Add(Image(CType(i, BExImage)))
        Next
        Return lList
    End Function

End Class
