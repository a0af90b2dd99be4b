' Declares the Office and Excel enumerations, event delegate signatures and cursor constants that
' the add-in's BExConnect class uses, and supplies a shared tracing helper built on
' System.Diagnostics.Trace. Tracing is switched on by the shared TraceActive flag, which the
' static constructor seeds from BExUserSettings and SaveTraceSetting writes back. AddListener must
' run before DisplayTrace, because it is what picks and stores the trace file path.
' AddStringListener adds a second, in-memory sink whose text getTraceString returns. Every writer
' method goes through Trace, so it reaches whichever listeners are attached at that moment.
Imports System.Runtime
Imports Microsoft.VisualBasic.CallType
Imports System.Runtime.InteropServices
Imports BExAPI
Imports BExSelector
Imports BExSelector.BExSelectorHelper
Imports BExSelectorDialog
Imports v_IExcelJob = BExSelector.BExSelectorHelper.IExcelJob
Imports System.Text

Imports dramevel.bip.bv
Imports BExCommon.BExAddinInterface
Imports BExConnect.BExExcelJobType
Imports BExAnalyzer.BExAnalyzerLib
Imports BExAnalyzer.CBExTools

Imports BExAnalyzer.BExExcelJob
Imports BExSelectorShared.ConverterRRI
Imports BExCommon.ReadSystemInfosRRI

Partial Public NotInheritable Class BExConnect

    ''' <summary>
    ''' Uses the mso shape numbering, in which msoShapeMixed (-2) stands for a mixed selection and
    ''' msoShapeNotPrimitive (138) for a shape that is not one of the built-in forms.
    ''' </summary>
    Public Enum BExMsoAutoShapeType
        msoShape16pointStar = 94
        msoShape24pointStar = 95
        msoShape32pointStar = 96
        msoShape4pointStar = 91
        msoShape5pointStar = 92
        msoShape8pointStar = 93
        msoShapeActionButtonBackorPrevious = 129
        msoShapeActionButtonBeginning = 131
        msoShapeActionButtonCustom = 125
        msoShapeActionButtonDocument = 134
        msoShapeActionButtonEnd = 132
        msoShapeActionButtonForwardorNext = 130
        msoShapeActionButtonHelp = 127
        msoShapeActionButtonHome = 126
        msoShapeActionButtonInformation = 128
        msoShapeActionButtonMovie = 136
        msoShapeActionButtonReturn = 133
        msoShapeActionButtonSound = 135
        msoShapeArc = 25
        msoShapeBalloon = 137
        msoShapeBentArrow = 41
        msoShapeBentUpArrow = 44
        msoShapeBevel = 15
        msoShapeBlockArc = 20
        msoShapeCan = 13
        msoShapeChevron = 52
        msoShapeCircularArrow = 60
        msoShapeCloudCallout = 108
        msoShapeCross = 11
        msoShapeCube = 14
        msoShapeCurvedDownArrow = 48
        msoShapeCurvedDownRibbon = 100
        msoShapeCurvedLeftArrow = 46
        msoShapeCurvedRightArrow = 45
        msoShapeCurvedUpArrow = 47
        msoShapeCurvedUpRibbon = 99
        msoShapeDiamond = 4
        msoShapeDonut = 18
        msoShapeDoubleBrace = 27
        msoShapeDoubleBracket = 26
        msoShapeDoubleWave = 104
        msoShapeDownArrow = 36
        msoShapeDownArrowCallout = 56
        msoShapeDownRibbon = 98
        msoShapeExplosion1 = 89
        msoShapeExplosion2 = 90
        msoShapeFlowchartAlternateProcess = 62
        msoShapeFlowchartCard = 75
        msoShapeFlowchartCollate = 79
        msoShapeFlowchartConnector = 73
        msoShapeFlowchartData = 64
        msoShapeFlowchartDecision = 63
        msoShapeFlowchartDelay = 84
        msoShapeFlowchartDirectAccessStorage = 87
        msoShapeFlowchartDisplay = 88
        msoShapeFlowchartDocument = 67
        msoShapeFlowchartExtract = 81
        msoShapeFlowchartInternalStorage = 66
        msoShapeFlowchartMagneticDisk = 86
        msoShapeFlowchartManualInput = 71
        msoShapeFlowchartManualOperation = 72
        msoShapeFlowchartMerge = 82
        msoShapeFlowchartMultidocument = 68
        msoShapeFlowchartOffpageConnector = 74
        msoShapeFlowchartOr = 78
        msoShapeFlowchartPredefinedProcess = 65
        msoShapeFlowchartPreparation = 70
        msoShapeFlowchartProcess = 61
        msoShapeFlowchartPunchedTape = 76
        msoShapeFlowchartSequentialAccessStorage = 85
        msoShapeFlowchartSort = 80
        msoShapeFlowchartStoredData = 83
        msoShapeFlowchartSummingJunction = 77
        msoShapeFlowchartTerminator = 69
        msoShapeFoldedCorner = 16
        msoShapeHeart = 21
        msoShapeHexagon = 10
        msoShapeHorizontalScroll = 102
        msoShapeIsoscelesTriangle = 7
        msoShapeLeftArrow = 34
        msoShapeLeftArrowCallout = 54
        msoShapeLeftBrace = 31
        msoShapeLeftBracket = 29
        msoShapeLeftRightArrow = 37
        msoShapeLeftRightArrowCallout = 57
        msoShapeLeftRightUpArrow = 40
        msoShapeLeftUpArrow = 43
        msoShapeLightningBolt = 22
        msoShapeLineCallout1 = 109
        msoShapeLineCallout1AccentBar = 113
        msoShapeLineCallout1BorderandAccentBar = 121
        msoShapeLineCallout1NoBorder = 117
        msoShapeLineCallout2 = 110
        msoShapeLineCallout2AccentBar = 114
        msoShapeLineCallout2BorderandAccentBar = 122
        msoShapeLineCallout2NoBorder = 118
        msoShapeLineCallout3 = 111
        msoShapeLineCallout3AccentBar = 115
        msoShapeLineCallout3BorderandAccentBar = 123
        msoShapeLineCallout3NoBorder = 119
        msoShapeLineCallout4 = 112
        msoShapeLineCallout4AccentBar = 116
        msoShapeLineCallout4BorderandAccentBar = 124
        msoShapeLineCallout4NoBorder = 120
        msoShapeMixed = -2
        msoShapeMoon = 24
        msoShapeNoSymbol = 19
        msoShapeNotchedRightArrow = 50
        msoShapeNotPrimitive = 138
        msoShapeOctagon = 6
        msoShapeOval = 9
        msoShapeOvalCallout = 107
        msoShapeParallelogram = 2
        msoShapePentagon = 51
        msoShapePlaque = 28
        msoShapeQuadArrow = 39
        msoShapeQuadArrowCallout = 59
        msoShapeRectangle = 1
        msoShapeRectangularCallout = 105
        msoShapeRegularPentagon = 12
        msoShapeRightArrow = 33
        msoShapeRightArrowCallout = 53
        msoShapeRightBrace = 32
        msoShapeRightBracket = 30
        msoShapeRightTriangle = 8
        msoShapeRoundedRectangle = 5
        msoShapeRoundedRectangularCallout = 106
        msoShapeSmileyFace = 17
        msoShapeStripedRightArrow = 49
        msoShapeSun = 23
        msoShapeTrapezoid = 3
        msoShapeUpArrow = 35
        msoShapeUpArrowCallout = 55
        msoShapeUpDownArrow = 38
        msoShapeUpDownArrowCallout = 58
        msoShapeUpRibbon = 97
        msoShapeUTurnArrow = 42
        msoShapeVerticalScroll = 101
        msoShapeWave = 103
    End Enum

    ''' <summary>
    ''' Values are not in declaration order: msoBarLeft is 0 and msoBarTop is 1. Code should compare
    ''' against the members, not against their position in the list.
    ''' </summary>
    Public Enum BExMsoBarPosition
        msoBarTop = 1
        msoBarBottom = 3
        msoBarLeft = 0
        msoBarRight = 2
        msoBarFloating = 4
        msoBarMenuBar = 6
        msoBarPopup = 5
    End Enum

    ''' <summary>
    ''' msoButtonDown is -1, the COM value for True, while msoButtonUp is 0. That way a pressed
    ''' state also reads as a boolean true.
    ''' </summary>
    Public Enum BExMsoButtonState
        msoButtonDown = -1
        msoButtonMixed = 2
        msoButtonUp = 0
    End Enum

    Public Enum BExMsoControlType
        msoControlButton = 1
        msoControlPopup = 10
    End Enum

    Public Enum BExMsoScriptLanguage
        msoScriptLanguageASP = 3
        msoScriptLanguageJava = 1
        msoScriptLanguageOther = 4
        msoScriptLanguageVisualBasic = 2
    End Enum

    Public Enum BExMsoScriptLocation
        msoScriptLocationInBody = 2
        msoScriptLocationInHead = 1
    End Enum

    ''' <summary>
    ''' Two members mean true: msoTrue is -1 and msoCTrue is 1. A test against only one of them
    ''' fails for a value that carries the other.
    ''' </summary>
    Public Enum BExMsoTriState
        msoCTrue = 1
        msoTrue = -1
        msoFalse = 0
        msoTriStateMixed = -2
        msoTriStateToggle = -3
    End Enum

    Public Enum BExMsoZOrderCmd
        msoBringForward = 2
        msoBringInFrontOfText = 4
        msoBringToFront = 0
        msoSendBackward = 3
        msoSendBehindText = 5
        msoSendToBack = 1
    End Enum

    ''' <summary>
    ''' Several members are negative Excel constants, such as xlCellTypeFormulas at -4123, and the
    ''' rest are small positives. The values cannot be treated as a contiguous range.
    ''' </summary>
    Public Enum BExXlCellType
        xlCellTypeAllFormatConditions = -4172
        xlCellTypeAllValidation = -4174
        xlCellTypeBlanks = 4
        xlCellTypeComments = -4144
        xlCellTypeConstants = 2
        xlCellTypeFormulas = -4123
        xlCellTypeLastCell = 11
        xlCellTypeSameFormatConditions = -4173
        xlCellTypeSameValidation = -4175
        xlCellTypeVisible = 12
    End Enum

    Public Enum BExXlLookAt
        xlWhole = 1
        xlPart = 2
    End Enum

    Public Enum BExXlSheetVisible
        xlSheetVisible = -1
        xlSheetHidden = 0
        xlSheetVeryHidden = 2
    End Enum

    ''' <summary>
    ''' These act as bit flags. xlExtraSpecial is 23, which is 16+4+2+1, so it covers errors,
    ''' logical values, text values and numbers together.
    ''' </summary>
    Public Enum BExXlSpecialCellsValue
        xlErrors = 16
        xlLogical = 4
        xlNumbers = 1
        xlTextValues = 2
        xlExtraSpecial = 23
    End Enum


#Region "Public Event"

    ''' <summary>
    ''' Handlers that take cCancel ByRef can set it to True, and the caller then sees the change
    ''' once the handler returns. The Sheet handlers are Public; the Workbook handlers are Friend
    ''' and reachable only inside this assembly.
    ''' </summary>
    Public Delegate Sub BeforeCloseEventHandler()
    Public Delegate Sub SheetActivateEventHandler(ByVal iSheet As Object)
    Public Delegate Sub SheetBeforeDoubleClickEventHandler(ByVal iSheet As Object, ByVal iRange As Object, ByRef cCancel As Boolean)
    Public Delegate Sub SheetBeforeRightClickEventHandler(ByVal iSheet As Object, ByVal iRange As Object, ByRef cCancel As Boolean)
    Public Delegate Sub SheetChangeEventHandler(ByVal iSheet As Object, ByVal iRange As Object)
    Public Delegate Sub SheetSelectionChangeEventHandler(ByVal iSheet As Object, ByVal iRange As Object)
    Friend Delegate Sub WorkbookActivateEventHandler(ByVal iWorkbook As Object)
    Friend Delegate Sub WorkbookBeforeCloseEventHandler(ByVal iWorkbook As Object, ByRef cCancel As Boolean)
    Friend Delegate Sub WorkbookBeforeSaveEventHandler(ByVal iWorkbook As Object, ByRef cCancel As Boolean)
    ''' <summary>
    ''' Unlike the other workbook handlers, this one receives only the name and no workbook object.
    ''' </summary>
    Friend Delegate Sub WorkbookClosedEventHandler(ByVal iWorkbookName As String)
    Friend Delegate Sub WorkbookNewEventHandler(ByVal iWorkbook As Object)
    Friend Delegate Sub WorkbookOpenEventHandler(ByVal iWorkbook As Object)

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Holds only the maximized state, with the Excel value -4137.
    ''' </summary>
    Private Enum ExcelWindowState
        xlMaximized = -4137
    End Enum

    ''' <summary>
    ''' Default is -4143, while the other pointers are the small values 1 to 3.
    ''' </summary>
    Friend Enum MousePointer
        [Default] = -4143
        NorthwestArrow = &H1
        Wait = &H2
        IBeam = &H3
    End Enum

#End Region

End Class ' Main Class

Friend NotInheritable Class BExExcelTraceListener
    ''' <summary>
    ''' Keeps every traced message in memory for the life of the listener and never trims it, so the
    ''' text returned by getString grows with each write.
    ''' </summary>
    Private Class StringTraceListener
        Inherits TraceListener

        Private pString As New System.Text.StringBuilder

        Friend Function getString() As String
            getString = pString.ToString
        End Function

        Public Overrides Sub Write(ByVal message As String)
            pString.Append(message)
        End Sub

        Public Overrides Sub WriteLine(ByVal message As String)
            ' Ends each line with a lone carriage return (vbCr), not CR+LF, so getString output
            ' splits into lines only on CR.
            pString.Append(message & (vbCr))
        End Sub
    End Class

    Private Const cTraceKey As String = "Trace\"
    ''' <summary>
    ''' A plain shared switch read by AddListener and DisplayTrace. Changing it at runtime does not
    ''' add or remove listeners that are already attached.
    ''' </summary>
    Friend Shared Property TraceActive() As Boolean
        Get
            TraceActive = psTraceActive
        End Get
        Set(ByVal Value As Boolean)
            psTraceActive = Value
        End Set
    End Property

    Private Shared psTraceActive As Boolean
    Private Shared pslistener As StringTraceListener

    ''' <summary>
    ''' Runs once, before the first use of the class. It can only turn tracing on; when the stored
    ''' setting is False the flag keeps its default of False.
    ''' </summary>
    Shared Sub New()
        If BExUserSettings.TraceActive Then
            psTraceActive = True
        End If
    End Sub
    Public Shared ReadOnly Property TraceFileName() As String
        Get
            Return psFullTraceFileName
        End Get
    End Property

    Private Shared psFullTraceFileName As String
    Friend Shared Sub AddListener()
        ' Assigned but not read anywhere further down in this method.
        Dim uID As Long = DateTime.Now.Ticks
        Try
            If TraceActive Then

                Dim uNow As DateTime = Now
                ' Date parts are not zero-padded, so hour 9, minute 5 and second 7 produce
                ' "_9_5_7".
                Dim uFormattedDate As String = uNow.Year.ToString() & "_" & _
                                                uNow.Month.ToString() & "_" & _
                                                uNow.Day.ToString() & "_" & _
                                                uNow.Hour.ToString() & "_" & _
                                                uNow.Minute & "_" & _
                                                uNow.Second
                Dim cTraceFileName As String = "\BexAnalyzerTrace_" & uFormattedDate
                ' check if file exists and append Number
                Dim iCounter As Integer
                ' Starts at suffix 0 and counts up until it finds a name that does not exist yet.
                ' If _0 and _1 are already there, the file becomes _2.
                Do While (System.IO.File.Exists(BExFileUtilities.Traces & "\" & cTraceFileName & "_" & iCounter.ToString & ".txt"))
                    iCounter += 1
                Loop
                ' Stored before the file is created. If creation then fails, TraceFileName still
                ' returns this path even though no listener was attached.
                psFullTraceFileName = (BExFileUtilities.Traces & "\" & cTraceFileName & "_" & iCounter.ToString & _
                    ".txt")

                Try
                    ' CreateText opens the file for writing, and the resulting writer is owned by
                    ' the TextWriterTraceListener. Any failure is swallowed, so tracing silently
                    ' goes on without a file sink.
                    Trace.Listeners.Add(New TextWriterTraceListener(System.IO.File.CreateText(TraceFileName)))
                Catch exc As Exception
                End Try

            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Each call adds a new listener and overwrites the reference, but earlier instances stay in
    ''' Trace.Listeners and keep receiving output. getTraceString reads only the most recent one.
    ''' </summary>
    Friend Shared Sub AddStringListener()
        pslistener = New StringTraceListener
        Trace.Listeners.Add(pslistener)
    End Sub
    ''' <summary>
    ''' Returns a fixed placeholder instead of Nothing when AddStringListener has not been called.
    ''' </summary>
    Friend Shared Function getTraceString() As String
        If Not pslistener Is Nothing Then
            Return pslistener.getString
        End If
        Return "No Listener Attached"
    End Function
    ''' <summary>
    ''' Opens the file path chosen by AddListener in Notepad. It does nothing when tracing is off,
    ''' and it depends on AddListener having already set TraceFileName.
    ''' </summary>
    Public Shared Sub DisplayTrace()
        If psTraceActive Then
            Shell("notepad.exe " & TraceFileName, AppWinStyle.NormalFocus)
        End If
    End Sub

    ''' <summary>
    ''' Persists the current flag, which the static constructor reads the next time the class is
    ''' loaded.
    ''' </summary>
    Friend Shared Sub SaveTraceSetting()
        BExUserSettings.TraceActive = psTraceActive
    End Sub


    ''----------------------------------------------------------------------------------
    ''  Write Exception to Trace
    ''----------------------------------------------------------------------------------
    Friend Shared Sub WriteExceptionToTrace(ByVal iException As Exception)

        Dim uException As Exception = iException
        Dim uCounter As Integer

        ' Walks the InnerException chain from the outermost exception inward. The block for each
        ' level has a timestamped header, the full ToString, then the message and stack trace.
        Do While Not uException Is Nothing

            Trace.WriteLine("-------------------" & System.DateTime.Now.ToString & "-------------------")
            Trace.WriteLine(uException.ToString)
            Trace.WriteLine(uException.Message)
            Trace.WriteLine(uException.StackTrace)
            Trace.Flush()

            uException = uException.InnerException
            ' Numbers the inner exceptions from 1. With one inner exception the output is the
            ' outer block, a separator with "Inner Exception: 1", the inner block, and a closing
            ' separator.
            uCounter += 1

            If Not uException Is Nothing Then
                Trace.WriteLine("--------------------------------------------------------------------------")
                Trace.WriteLine("Inner Exception: " & uCounter.ToString)
            Else
                Trace.WriteLine("--------------------------------------------------------------------------")
            End If

            ' Flushes after every level so listener buffers are written out even if the process
            ' stops partway through a long chain.
            Trace.Flush()

        Loop

    End Sub

    Friend Shared Sub WriteLine(ByVal iMessage As String)
        ' Prefixes the message with the short date and long time. Flushing right away keeps the
        ' file current for DisplayTrace.
        Trace.WriteLine(Now.ToShortDateString & " " & Now.ToLongTimeString & " -> " + iMessage)
        Trace.Flush()
    End Sub
    Public Shared Sub WriteLineSeparator()
        Dim uTraceStartedText As String = "* Trace Started as: " & Now.ToShortDateString & " " & Now.ToLongTimeString & "*"
        Dim uStars As String
        ' Makes the star border exactly as long as the banner text, so a 40-character banner gets
        ' 40 stars above and below.
        uStars = New String("*"c, uTraceStartedText.Length)
        Trace.WriteLine(uStars)
        Trace.WriteLine(uTraceStartedText)
        Trace.WriteLine(uStars)
        Trace.WriteLine("")
        Trace.Flush()
    End Sub
End Class
