' Part of the Excel-workbook application class: it holds the per-workbook and shared flags, maps
' between BEx style names and theme style values, and builds an instance for one open Excel
' workbook. The shared constructor picks the decimal separator once from Excel's settings. The
' private constructor registers the new instance in the shared dictionary, makes a visible sheet
' active, attaches the repository sheet, and then either upgrades an old-format workbook or builds
' from script. It then protects the workbook and restores the workbook's saved flag so that
' construction itself leaves the workbook unmodified.
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.variables
Imports dramevel.bi.et.common

Partial Public Class BExExcelApplication
    Inherits BExApplication

    Private pAreStylesApplied As Boolean = False
    Private pParentType As BExVariables.BExParentType = BExVariables.BExParentType.None
    Private pValid As Boolean = True
    ''' <summary>
    ''' These three flags are Shared, so every instance reads and writes the same values through the
    ''' properties below. They all start as True.
    ''' </summary>
    Private Shared pNavBlockIntersected As Boolean = True
    Private Shared pGridIntersected As Boolean = True
    Private Shared pNotDone As Boolean = True

    Public Shared Property IsNavBlockIntersected() As Boolean
        Get
            Return pNavBlockIntersected
        End Get
        Set(ByVal value As Boolean)
            pNavBlockIntersected = value
        End Set
    End Property

    Public Shared Property IsGridIntersected() As Boolean
        Get
            Return pGridIntersected
        End Get
        Set(ByVal value As Boolean)
            pGridIntersected = value
        End Set
    End Property

    Public Shared Property IsNotDone() As Boolean
        Get
            Return pNotDone
        End Get
        Set(ByVal value As Boolean)
            pNotDone = value
        End Set
    End Property

    ''' <summary>
    ''' Shared map from an Excel workbook object to its BExExcelApplication instance, filled by the
    ''' constructor with the workbook as key. Hashtable.Add throws on a duplicate key, so building a
    ''' second instance for the same workbook object fails inside the constructor's Try.
    ''' </summary>
    Private Shared psDic As IDictionary = New System.Collections.Hashtable()
    Private Shared bProcessqueryvar As Boolean = False
    Private Shared psDefaultWorkbook As New BExOpenSaveServices.OSObjectInformation

    Public Shared Property ProcessQueryVar() As Boolean
        Get
            Return bProcessqueryvar
        End Get
        Set(ByVal value As Boolean)
            bProcessqueryvar = value
        End Set
    End Property

    Public Shared Property ProcessQueryVariable() As DataTable
        Get
            Return pProcessQueryvar
        End Get
        Set(ByVal value As DataTable)
            pProcessQueryvar = value
        End Set
    End Property

    Private pInSideReSaveWorkbookMethod As Boolean = False
    Private p3xWorkbook As Boolean = False

    Private pCalculationMode As New Stack
    Private pUpgradeFlag As Boolean = False

    ''' <summary>
    ''' Registry key path built from the Excel version; for a version value of 16 this gives
    ''' "Software\Microsoft\Office\16.0\Excel\Security". The _GPO variant points at the policies
    ''' branch of the same version.
    ''' </summary>
    Private pRegExcelTrustVBASetting As String = "Software\Microsoft\Office\" & BExConnect.ExcelVersion & ".0\Excel\Security"
    Private pRegExcelTrustVBASetting_GPO As String = "Software\Policies\Microsoft\office\" & BExConnect.ExcelVersion & ".0\excel\security"

    Private bHandlingHugeWorkbook As Boolean = False

    'Primarily use in BEx 3.x upgrade
    'Part of BEx query parse
    Friend pActiveDP As New ArrayList
    Friend pActiveItem As New ArrayList

    ''' <summary>
    ''' Removes every custom XML part in the workbook that is stored under the application
    ''' namespace. If there are none, nothing is deleted.
    ''' </summary>
    Private Sub DeleteSerializeTextInXmlParts()
        Dim lathCustomXmlParts = Workbook.CustomXMLParts.SelectByNamespace(cAPPLICATION_XML_NAMESPACE)
        If lathCustomXmlParts.Count > 0 Then
            For Each lCustomXmlPart In lathCustomXmlParts
                lCustomXmlPart.Delete()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Turns on optimized storage when the server flag reports it active. It never turns it off, so
    ''' an existing True setting is kept when the flag is inactive.
    ''' </summary>
    Private Sub UpdateOptimizeStorageFromServer()
        If BExUtil.isActive_USE_OPTIMIZE_STORAGE Then
            Properties.UseOptimizeStorage = True
        End If
    End Sub

#Region "Constructor"

    ''' <summary>
    ''' Maps a workbook style name such as "SAPBEXstdData" to its theme style value. The match is
    ''' case-sensitive, because Select Case compares strings exactly. An unknown name hits the empty
    ''' Case Else and returns the enum's default value.
    ''' </summary>
    Private Shared ReadOnly Property Style(ByVal iStyleName As String) As BExTheme.BExStyle
        Get
            Select Case iStyleName
                Case "SAPBEXaggData"
                    Style = BExTheme.BExStyle.aggData
                Case "SAPBEXaggDataEmph"
                    Style = BExTheme.BExStyle.aggDataEmph
                Case "SAPBEXaggItem"
                    Style = BExTheme.BExStyle.aggItem
                Case "SAPBEXchaText"
                    Style = BExTheme.BExStyle.chaText
                Case "SAPBEXexcBad7"
                    Style = BExTheme.BExStyle.excBad7
                Case "SAPBEXexcBad8"
                    Style = BExTheme.BExStyle.excBad8
                Case "SAPBEXexcBad9"
                    Style = BExTheme.BExStyle.excBad9
                Case "SAPBEXexcCritical4"
                    Style = BExTheme.BExStyle.excCritical4
                Case "SAPBEXexcCritical5"
                    Style = BExTheme.BExStyle.excCritical5
                Case "SAPBEXexcCritical6"
                    Style = BExTheme.BExStyle.excCritical6
                Case "SAPBEXexcGood1"
                    Style = BExTheme.BExStyle.excGood1
                Case "SAPBEXexcGood2"
                    Style = BExTheme.BExStyle.excGood2
                Case "SAPBEXexcGood3"
                    Style = BExTheme.BExStyle.excGood3
                Case "SAPBEXfilterDrill"
                    Style = BExTheme.BExStyle.filterDrill
                Case "SAPBEXfilterItem"
                    Style = BExTheme.BExStyle.filterItem
                Case "SAPBEXfilterText"
                    Style = BExTheme.BExStyle.filterText
                Case "SAPBEXformats"
                    Style = BExTheme.BExStyle.formats
                Case "SAPBEXheaderItem"
                    Style = BExTheme.BExStyle.headerItem
                Case "SAPBEXheaderText"
                    Style = BExTheme.BExStyle.headerText
                Case "SAPBEXHLevel0"
                    Style = BExTheme.BExStyle.HLevel0
                Case "SAPBEXHLevel1"
                    Style = BExTheme.BExStyle.HLevel1
                Case "SAPBEXHLevel2"
                    Style = BExTheme.BExStyle.HLevel2
                Case "SAPBEXHLevel3"
                    Style = BExTheme.BExStyle.HLevel3
                Case "SAPBEXstdData"
                    Style = BExTheme.BExStyle.stdData
                Case "SAPBEXstdDataEmph"
                    Style = BExTheme.BExStyle.stdDataEmph
                Case "SAPBEXstdItem"
                    Style = BExTheme.BExStyle.stdItem
                Case "SAPBEXstdItemX"
                    Style = BExTheme.BExStyle.stdItemX
                Case "SAPBEXtitle"
                    Style = BExTheme.BExStyle.title
                Case "SAPBEXresDataEmph"
                    Style = BExTheme.BExStyle.resDataEmph
                Case "SAPBEXresData"
                    Style = BExTheme.BExStyle.resData
                Case "SAPBEXresItem"
                    Style = BExTheme.BExStyle.SAPBEXresItem
                Case "SAPBEXundefined"
                    Style = BExTheme.BExStyle.undefined
                Case "SAPBEXunassignedItem"
                    Style = BExTheme.BExStyle.unassignedItem
                Case Else
            End Select

        End Get

    End Property

    ''' <summary>
    ''' Reverse lookup from a theme style value to its style name, used where a named workbook style
    ''' must be found or created. Values with no case, including SAPBEXresItem, fall to Case Else
    ''' and give an empty string, so callers get "" rather than an exception.
    ''' </summary>
    Private Shared ReadOnly Property StyleName(ByVal iStyle As BExTheme.BExStyle) As String
        Get
            Select Case iStyle
                Case BExTheme.BExStyle.aggData
                    StyleName = "SAPBEXaggData"
                Case BExTheme.BExStyle.aggDataEmph
                    StyleName = "SAPBEXaggDataEmph"
                Case BExTheme.BExStyle.aggItem
                    StyleName = "SAPBEXaggItem"
                Case BExTheme.BExStyle.chaText
                    StyleName = "SAPBEXchaText"
                Case BExTheme.BExStyle.excBad7
                    StyleName = "SAPBEXexcBad7"
                Case BExTheme.BExStyle.excBad8
                    StyleName = "SAPBEXexcBad8"
                Case BExTheme.BExStyle.excBad9
                    StyleName = "SAPBEXexcBad9"
                Case BExTheme.BExStyle.excCritical4
                    StyleName = "SAPBEXexcCritical4"
                Case BExTheme.BExStyle.excCritical5
                    StyleName = "SAPBEXexcCritical5"
                Case BExTheme.BExStyle.excCritical6
                    StyleName = "SAPBEXexcCritical6"
                Case BExTheme.BExStyle.excGood1
                    StyleName = "SAPBEXexcGood1"
                Case BExTheme.BExStyle.excGood2
                    StyleName = "SAPBEXexcGood2"
                Case BExTheme.BExStyle.excGood3
                    StyleName = "SAPBEXexcGood3"
                Case BExTheme.BExStyle.filterDrill
                    StyleName = "SAPBEXfilterDrill"
                Case BExTheme.BExStyle.filterItem
                    StyleName = "SAPBEXfilterItem"
                Case BExTheme.BExStyle.filterText
                    StyleName = "SAPBEXfilterText"
                Case BExTheme.BExStyle.formats
                    StyleName = "SAPBEXformats"
                Case BExTheme.BExStyle.headerItem
                    StyleName = "SAPBEXheaderItem"
                Case BExTheme.BExStyle.headerText
                    StyleName = "SAPBEXheaderText"
                Case BExTheme.BExStyle.HLevel0
                    StyleName = "SAPBEXHLevel0"
                Case BExTheme.BExStyle.HLevel1
                    StyleName = "SAPBEXHLevel1"
                Case BExTheme.BExStyle.HLevel2
                    StyleName = "SAPBEXHLevel2"
                Case BExTheme.BExStyle.HLevel3
                    StyleName = "SAPBEXHLevel3"
                Case BExTheme.BExStyle.stdData
                    StyleName = "SAPBEXstdData"
                Case BExTheme.BExStyle.stdDataEmph
                    StyleName = "SAPBEXstdDataEmph"
                Case BExTheme.BExStyle.stdItem
                    StyleName = "SAPBEXstdItem"
                Case BExTheme.BExStyle.stdItemX
                    StyleName = "SAPBEXstdItemX"
                Case BExTheme.BExStyle.title
                    StyleName = "SAPBEXtitle"
                Case BExTheme.BExStyle.resDataEmph
                    StyleName = "SAPBEXresDataEmph"
                Case BExTheme.BExStyle.resData
                    StyleName = "SAPBEXresDataEmph"
                Case BExTheme.BExStyle.unassignedItem
                    StyleName = "SAPBEXunassignedItem"
                Case BExTheme.BExStyle.undefined
                    StyleName = "SAPBEXundefined"
                Case Else
                    StyleName = ""
            End Select
        End Get

    End Property

    Private Shared Function GetWorkbookWindowName() As String
        Return "EXCEL7"
    End Function

    ''' <summary>
    ''' Runs once, before the first use of the class, and sets the shared DecimalSeparator from
    ''' Excel's own setting. Any character other than "." selects comma. If the late-bound Excel
    ''' object lacks the member, the MissingMemberException is caught and dot is used.
    ''' </summary>
    Shared Sub New()
        Try
            If BExConnect.ExcelApplication.DecimalSeparator = "."c Then ' set preferences for American and French Excel
                DecimalSeparator = AllowedDecimalSeparators.dot
            Else
                DecimalSeparator = AllowedDecimalSeparators.comma
            End If
        Catch ex As MissingMemberException
            DecimalSeparator = AllowedDecimalSeparators.dot
        End Try
    End Sub


    ''' <summary>
    ''' Builds the instance for the open workbook named iWorkbookName. Order matters: the instance
    ''' is registered and counted before any upgrade or script step, so on the early Exit Sub paths
    ''' it stays in psDic and the counter stays advanced. In those cases pConstructed is never set
    ''' and NewApplicationConstructed is not raised.
    ''' </summary>
    Private Sub New(ByVal iWorkbookName As String)
        MyBase.New(BExConnect.WorkbookTrusted)

        Dim lFormat As Boolean
        Dim lMassMigrationFlag As Boolean
        Try
            ' The instance takes the current counter value as its number, and the shared counter
            ' is advanced only after the dictionary Add succeeds.
            pInstance = psInstanceCounter
            pWorkbook = BExConnect.ExcelApplication.Workbooks(iWorkbookName)
            pAppProps = Properties
            pColumnWidth = New Collections.ArrayList

            psDic.Add(pWorkbook, Me)
            psInstanceCounter += 1

            pDragAndDropProcessor = New BExDragAndDropProcessor(Me)

            DisplayObject = New BExDisplay(Me)

            Try
                ' If the active sheet is hidden, the first visible worksheet is activated instead.
                ' A COMException here, for example when the active sheet is a kind that lacks
                ' these members, is only traced and construction continues.
                If pWorkbook.Activesheet IsNot Nothing Then
                    If pWorkbook.Activesheet.Visible <> cxlSheetVisible Then
                        For Each visible_Sheet As Object In pWorkbook.Worksheets
                            If visible_Sheet.Visible = cxlSheetVisible Then
                                visible_Sheet.Activate()
                                Exit For
                            End If
                        Next
                    End If
                End If
            Catch ex As System.Runtime.InteropServices.COMException
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try

            ' Remembers whether the workbook was unmodified before the attach, upgrade and protect
            ' steps change it. The flag is written back further down, so opening does not leave a
            ' save prompt.
            lFormat = pWorkbook.Saved

            AttachRepositorySheet(False)

            ' Making the pWorkbook active before structure check
            ' Else Excel predefined variables cannot be obtained in case when the
            ' AutoSwapValue check box was enabled and the excel variable was at the tail end of the message box
            If BExConnect.ExcelApplication.ActiveWorkbook IsNot Nothing Then
                If BExConnect.ExcelApplication.ActiveWorkbook.Name <> pWorkbook.Name Then
                    pWorkbook.Activate()
                End If
            End If

            ' An old queries sheet marks an older-format workbook. Under mass migration no dialog
            ' is shown and Ok is assumed; message display, exit macros, popups and Excel alerts
            ' are switched off so the run needs no user input. Otherwise the user chooses with an
            ' Ok/Cancel box.
            If OldSAPBEXqueriesSheet IsNot Nothing Then
                Dim lShow As MsgBoxStyle = MsgBoxStyle.OkCancel
                Dim Upgrade As MsgBoxResult
                lMassMigrationFlag = BExUpgradeService.AllowMassMigration
                If lMassMigrationFlag Then
                    Upgrade = MsgBoxResult.Ok

                    BExUserSettings.DoNotRunExitMacros = True

                    BExUserSettings.DisplayMessagesAutomatically = False
                    BExUserSettings.CancelPopupDelay = 0
                    BExUserSettings.GlobalSingleDPRefresh = False
                    BExUserSettings.LaunchLegacyVersion = False

                    BExConnect.ExcelApplication.DisplayAlerts = False
                Else
                    Upgrade = MsgBox(BExAddInTexts.Opening3xWorkbookForUpgrade, lShow, BExAddInTexts.BExAnalyzer)
                End If
                If Upgrade = MsgBoxResult.Ok Then
                    ' If the upgrade reports failure, construction stops here and the workbook is
                    ' left unprotected by this method.
                    If Not DoUpgrade(False) Then
                        Exit Sub
                    End If
                Else
                    ' On Cancel, DoUpgrade is still called with True, and construction stops
                    ' either way.
                    DoUpgrade(True)
                    Exit Sub
                End If
            Else
                ' Workbooks that are not in the old format are built from the stored script and
                ' then unprotected.
                CreateFromScript()
                Unprotect()

            End If

            ' The update links are adjusted unless repair mode and mass migration are both on. For
            ' example, with RepairMode True and mass migration False, the adjustment still runs.
            If BExUserSettings.RepairMode = False Or lMassMigrationFlag = False Then
                AdjustUpdateLinks()
            End If

            ' Protection is applied again after the build or upgrade steps, and construction
            ' messages appear only when not mass-migrating.
            Protect(True, True)
            If lMassMigrationFlag = False Then
                ShowConstructionMessages()
            End If
            pConstructed = True
            ' Restores the saved flag captured before the structural changes.
            pWorkbook.Saved = lFormat

            Try
                ' A missing or empty description falls back to the workbook name. Both COM and
                ' general exceptions are swallowed here, so a failure leaves the description
                ' unchanged and does not stop construction.
                If Description Is Nothing Or Description = "" Then
                    Description = pWorkbook.Name
                End If
            Catch e As System.Runtime.InteropServices.COMException
            Catch ex As Exception

            End Try

            pFileFormat = Workbook.FileFormat
            ' The event is raised only after every step above has succeeded, so handlers see a
            ' fully built and protected instance.
            RaiseEvent NewApplicationConstructed(Me)
        Catch ex As System.Runtime.InteropServices.COMException
            ' COM failures are only written to the trace, while any other exception goes to the
            ' global unhandled-exception handler. In both cases the constructor returns normally
            ' with pConstructed possibly still False.
            BExExcelTraceListener.WriteExceptionToTrace(ex)
        Catch e As Exception
            BExConnect.Application_UnhandledException(e)
        End Try
    End Sub
#End Region
End Class
