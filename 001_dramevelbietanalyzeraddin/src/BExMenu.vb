' Builds the add-in's two Excel command bars, a design toolbox and an analysis toolbox, and routes
' the commands their buttons raise. CreateBExMenu runs Create, then Update, then RegisterEvents.
' Create takes each bar from a template bar by renaming it, applies the user's saved placement,
' and wires its existing buttons to command names through OnAction. Button images come from the
' shared image list and are turned into picture and mask pairs, cached per image in shared
' hashtables so each is rendered once per session. All state is Shared, so the class acts as one
' process-wide menu, and the CheckAndProcess helpers gate commands on cell, range, connection and
' design-mode conditions.
Option Explicit On

Imports System.Collections.Generic
Imports System.Drawing
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.common
Imports dramevel.bi.et.analyzer.core
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExSharedImageList
Imports dramevel.bi.et.Communication
Imports System.Windows.Forms

Imports Microsoft.Win32
Imports dramevel.bi.et.analyzer.common.openclientservices.conversion

''' <summary>
''' Handles the taskpane (aka menu) in the workbook window.
''' </summary>
Partial Friend NotInheritable Class BExMenu

#Region "Constants"

    ''' <summary>
    ''' Each name must match a control already on the template bar, because AddToolbarButton finds
    ''' the button by this name and then writes it into the button's Tag and Caption.
    ''' </summary>
    Private Const cToolbarButtonOpen As String = "BExOpen"
    Private Const cToolbarButtonSave As String = "BExSave"
    Private Const cToolbarButtonRefreshQuery As String = "BExRefresh"
    Private Const cToolbarButtonRefreshVariables As String = "BExRefreshVariables"
    Private Const cToolbarButtonTools As String = "BExTools"
    Private Const cToolbarButtonGlobalSettings As String = "BExStatus"
    Private Const cToolbarButtonConnectionConnected As String = "BExConnectionConnected"
    Private Const cToolbarButtonConnectionDisConnected As String = "BExConnectionDisconnected"
    Private Const cToolbarButtonSplash As String = "BExSplash"
    Private Const cToolbarButtonAbout As String = "BExAbout"
    Private Const cToolbarButtonToggleDesignMode As String = "BExDesignMode"
    Private Const cToolbarButtonInsertControlGrid As String = "BExItemGrid"
    Private Const cToolbarButtonInsertControlNavigation As String = "BExItemNavBlock"
    Private Const cToolbarButtonInsertControlFilter As String = "BExItemFilter"
    Private Const cToolbarButtonInsertControlButton As String = "BExItemButton"
    Private Const cToolbarButtonInsertControlDropdown As String = "BExItemDropDown"
    Private Const cToolbarButtonInsertControlCheckbox As String = "BExItemCheckBox"
    Private Const cToolbarButtonInsertControlRadioButton As String = "BExItemRadio"
    Private Const cToolbarButtonInsertControlConditions As String = "BExItemConditionList"
    Private Const cToolbarButtonInsertControlExceptions As String = "BExItemExceptionList"
    Private Const cToolbarButtonInsertControlText As String = "BExItemText"
    Private Const cToolbarButtonInsertControlMessages As String = "BExItemMessageList"
    Private Const cToolbarButtonWorkbookProperties As String = "BExWorkbookProperties"

    ''' <summary>
    ''' Live bar names. CreateToolbarControls and CreateToolbarNavigation rename the bars found
    ''' under the template names below to these names, and after the rename the template names no
    ''' longer resolve.
    ''' </summary>
    Friend Const cToolbarControls As String = "BEx Design Toolbox"
    Private Const cToolbarNavigation As String = "BEx Analysis Toolbox"
    Private Const cToolbarControlsTemplate As String = "xxxBEx Design Toolboxxxx"
    Private Const cToolbarNavigationTemplate As String = "xxxBEx Analysis Toolboxxxx"

    Private Const cToolbarNavigationSubMenuAbout As String = "BEx About Toolbox Item SubMenu"
    Private Const cToolbarNavigationSubMenuOpen As String = "BEx Open Toolbox Item SubMenu"
    Private Const cToolbarNavigationSubMenuSave As String = "BEx Save Toolbox Item SubMenu"
    Private Const cToolbarNavigationSubMenuRefresh As String = "BEx Refresh Toolbox Item SubMenu"
    Private Const cToolbarNavigationSubMenuTools As String = "BEx Tools Toolbox Item SubMenu"


#End Region

#Region "Properties"

    Private Shared pControlItems As System.Collections.IDictionary = Nothing
    Private Shared pMenu As Object = Nothing

    Private Shared pMenuSubMenuTools As Object = Nothing
    Private Shared pMenuSubMenuControls As Object = Nothing
    Private Shared pMenuSubMenuControlsItemsDefault As Integer = 0
    Private Shared pMenuSubMenuControlsCallerItemsFixDefault As Integer = 0
    Private Shared pMenuSubMenuControlsCallerItemsFix As Integer = 0

    ''' <summary>
    ''' Keyed by BExImage. Despite its name this table holds only the mask pictures built by
    ''' CreatePictureMask, while the next one holds the recoloured pictures built for Excel versions
    ''' above 11.
    ''' </summary>
    Private Shared pPicturesAndMasks As New Hashtable
    Private Shared pPicturesFuchsiaEliminated As New Hashtable

    Private Shared pToolbarNavigationSubMenuAbout As Object = Nothing
    Private Shared pToolbarNavigationSubMenuOpen As Object = Nothing
    Private Shared pToolbarNavigationSubMenuSave As Object = Nothing
    Private Shared pToolbarNavigationSubMenuRefresh As Object = Nothing
    Private Shared pToolbarNavigationSubMenuTools As Object = Nothing
    Private Shared pToolbarNavigationSubMenuOpenCallerItemsFix As Integer = 0   ' Anzahl der Controls auf dem Open - Untermenu vor den Einträgen aus der History

    ''' <summary>
    ''' Cleared only after Create succeeds, so CreateBExMenu builds the bars at most once; a failed
    ''' Create leaves it True and a later call tries again.
    ''' </summary>
    Friend Shared pCreateBExMenu As Boolean = True
    Private Shared pUpdateBExMenu As Boolean = True

    Private Shared pLanguage As String = Nothing
    Private Shared pLanguageChanged As Boolean = False

    Private Shared pCurrentlyProcessingCMD As CMD

#End Region

    ''' <summary>
    ''' Indicates whether the binded workbook is in design mode or not.
    ''' </summary>
    Friend Shared ReadOnly Property DesignMode() As Boolean
        Get
            ' With no Excel application or no bound workbook the property reports False, so
            ' callers treat those states as not being in design mode.
            If BExConnect.ExcelApplication Is Nothing Then
                Return False
            End If
            Dim lWorkbook As dramevel.bi.et.analyzer.api.BExApplication = BExConnect.BExWorkbook()
            If lWorkbook Is Nothing Then
                Return False
            Else
                Return (lWorkbook.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.DesignMode)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Get Toolbar by name.
    ''' </summary>
    ''' <param name="iName">A string indicating the name of the toolbar to get. 
    ''' The string should not be localized. Foreign installations have to use the localized 
    ''' name as defined for the respective language. On German installations for example 
    ''' cToolbarControls is equal to "Toolbar" to be localized.</param>
    ''' <returns>The toolbar, or Nothing if it does not exist.</returns>
    Private Shared ReadOnly Property Toolbar(ByVal iName As String) As Object
        Get
            ' CommandBars throws for a name it does not know, and both exception kinds are mapped
            ' to Nothing so callers can test the result with Is Nothing.
            If BExConnect.ExcelApplication Is Nothing Then
                Return Nothing
            End If
            Try
                Return BExConnect.ExcelApplication.CommandBars(iName)
            Catch ex As ArgumentException
                Return Nothing
            Catch ex As System.Runtime.InteropServices.COMException
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Gets the toolbar. The toolbar contains all the control related items.
    ''' </summary>
    Private Shared ReadOnly Property ToolbarControls() As Object
        Get
            ' Nothing is cached: each access does a fresh CommandBars lookup by the live name, so
            ' it finds the bar only once the template has been renamed.
            Return Toolbar(cToolbarControls)
        End Get
    End Property

    ''' <summary>
    ''' Gets the toolbar. The toolbar contains all the navigation related items.
    ''' </summary>
    Private Shared ReadOnly Property ToolbarNavigation() As Object
        Get
            Return Toolbar(cToolbarNavigation)
        End Get
    End Property

#Region "Initialization"

    ''' <summary>
    ''' Order matters: Create must build the bars before Update sets their state and RegisterEvents
    ''' hooks events. Create rethrows on failure, which skips the other two calls.
    ''' </summary>
    Friend Shared Sub CreateBExMenu()
        If Not pCreateBExMenu Then
            Exit Sub
        End If
        Create()
        Update()
        RegisterEvents()
    End Sub

    ''' <summary>
    ''' Process a registered command.
    ''' </summary>
    ''' <param name="iCMD">Command to process.</param>
    Friend Shared Sub ProcessCMD(ByVal iCMD As CMD)
        ' A Nothing command is ignored, and CMDDoesNotExist from Process is swallowed, so an
        ' unknown command silently does nothing.
        If iCMD Is Nothing Then
            Exit Sub
        End If
        Try
            Process(iCMD)
        Catch ex As CMDDoesNotExist
            'Ignore
        End Try
    End Sub

    ''' <summary>
    ''' Disabling only changes the enabled state. Enabling also runs Update so the buttons match the
    ''' current workbook and connection state again.
    ''' </summary>
    Friend Shared Sub SetBExMenuEnabled(Optional ByVal iEnabled As Boolean = True)
        SetEnabled(iEnabled)
        If iEnabled Then
            Update()
        End If
    End Sub

    Private Shared Function AddCommandBarButton(ByVal iCommandBar As Object, _
                                                ByVal iName As String, _
                                                ByVal iText As String, _
                                                ByVal iMacro As String, _
                                                ByVal iBeginGroup As Boolean, _
                                                Optional ByVal iType As Integer = 1, _
                                                Optional ByVal iEnabled As Boolean = True) As Object
        ' Unlike AddToolbarButton, this adds a new button to the bar. Tag stores the internal
        ' name, and OnAction stores the macro string Excel runs when the button is clicked.
        Dim lMenuItem As Object = iCommandBar.Controls.Add(Type:=BExConnect.BExMsoControlType.msoControlButton)
        lMenuItem.Tag = iName
        lMenuItem.Caption = iText
        lMenuItem.BeginGroup = iBeginGroup
        lMenuItem.OnAction = iMacro
        lMenuItem.DescriptionText = iText
        lMenuItem.TooltipText = iText
        lMenuItem.Enabled = iEnabled

        Return lMenuItem
    End Function
    Private Shared Function AddCommandBarButton(ByVal iCommandBar As Object, _
                                                    ByVal iName As String, _
                                                    ByVal iText As String, _
                                                    ByVal iImage As dramevel.bi.et.common.BExSharedImageList.BExImage, _
                                                    ByVal iMacro As String, _
                                                    Optional ByVal iBeginGroup As Boolean = False, _
                                                    Optional ByVal iType As Integer = 1) As Object
        ' Delegates to the overload above, where iEnabled defaults to True. A picture and mask are
        ' set only for a nonzero image value, so an image value of zero leaves a text-only button.
        Dim lMenuItem As Object = AddCommandBarButton(iCommandBar, iName, iText, iMacro, iBeginGroup)
        If CType(iImage, BExImage) <> 0 Then
            BExConnect.SetCommandBarButtonPicture(lMenuItem, CreatePicture(iImage))
            BExConnect.SetCommandBarButtonMask(lMenuItem, CreatePictureMask(iImage))
        End If
        Return lMenuItem
    End Function

    Private Shared Function AddToolbarButton(ByVal iToolbar As Object, _
                                             ByVal iName As String, _
                                             ByVal iText As String, _
                                             ByVal iImage As dramevel.bi.et.common.BExSharedImageList.BExImage, _
                                             Optional ByVal iMacro As String = "", _
                                             Optional ByVal iEnabled As Boolean = True) As Object

        ' The button is not created here; it is looked up by name on the template-derived bar. A
        ' Nothing result is traced and returned, and the bar is left unchanged.
        Dim lToolbarButton As Object = iToolbar.Controls(iName)
        If lToolbarButton Is Nothing Then
            Trace.WriteLine("BExMenu.AddToolbarButton: ButtonNotFound: " & iName)
            Trace.Flush()
            Return Nothing
        End If
        ' Caption receives the internal name while the localized text goes into the description
        ' and tooltip. OnAction receives the command name, such as CMD.Open.ToString, which is how
        ' a click reaches the matching command.
        lToolbarButton.Tag = iName
        lToolbarButton.Caption = iName
        lToolbarButton.OnAction = iMacro
        lToolbarButton.DescriptionText = iText
        lToolbarButton.TooltipText = iText
        lToolbarButton.Enabled = iEnabled
        ' Unlike the AddCommandBarButton overload, picture and mask are always applied here,
        ' whatever the image value.
        BExConnect.SetCommandBarButtonPicture(lToolbarButton, CreatePicture(iImage))
        BExConnect.SetCommandBarButtonMask(lToolbarButton, CreatePictureMask(iImage))
        Return lToolbarButton
    End Function

    Private Shared Sub ApplyRegistrySettingsToToolbar(ByVal iToolbar As Object)
        ' Every setting is looked up by the bar's current Name, so this must run after the
        ' template has been renamed to the live name, or it reads the template's settings instead.
        iToolbar.Position = CType(BExUserSettings.Postion(CType(iToolbar.Name, String)), Integer)
        iToolbar.Left = CInt(BExUserSettings.Left(CType(iToolbar.Name, String)))
        iToolbar.Top = CInt(BExUserSettings.Top(CType(iToolbar.Name, String)))
        iToolbar.RowIndex = CInt(BExUserSettings.Rows(CType(iToolbar.Name, String)))
        iToolbar.Visible = CBool(BExUserSettings.Visibility(CType(iToolbar.Name, String)))
    End Sub

    ''' <summary>
    ''' Checks if the selected cell is occupied already.
    ''' </summary>
    Private Shared Function CheckAndProcessIsCellOccupied() As Boolean
        ' Returns True, after telling the user, when the selected cell is already taken, which
        ' means the caller should abandon the insert.
        If BExConnect.BExWorkbookCellIsOccupied = True Then
            MsgBox(BExAddInTexts.TheCellIsAlreadyOccupiedByAnItemChooseADifferentCell, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks if iRange is void.
    ''' </summary>
    Private Shared Function CheckAndProcessIsRangeNothing(ByVal iRange As Object) As Boolean
        ' Same convention as above: True means the range was Nothing, the user has been told, and
        ' the caller should stop.
        If iRange Is Nothing Then
            MsgBox(BExAddInTexts.TheSelectionIsNotInAValidRange, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
            Return True
        End If
        Return False
    End Function

    Private Shared Function CheckAndProcessWorkbookProtectPasswordValidated() As Boolean
        ' Thin wrapper that gives the password check the same CheckAndProcess naming as the other
        ' gate helpers; the result comes straight from
        ' ProcessRequestWorkbookProtectPasswordValidation.
        Return ProcessRequestWorkbookProtectPasswordValidation()
    End Function

    Private Shared Function CheckAndProcessIsConnected() As Boolean
        ' Makes one connection attempt when not connected, then checks again; the result is True
        ' only if a connection exists afterwards.
        If Not CommunicationFactory.Connected Then
            ProcessConnectionConnect()
        End If
        If CommunicationFactory.Connected Then
            Return True
        End If
        Return False
    End Function

    Private Shared Function CheckAndProcessSwitchToDesignMode() As Boolean
        ' Already in design mode returns True with no side effects. Otherwise a workbook must
        ' exist and a connection must succeed, which may prompt a connect, before the workbook's
        ' own switch runs and its result is returned.
        If DesignMode Then
            Return True
        Else
            If BExConnect.WorkbookExists Then
                If CheckAndProcessIsConnected() Then
                    Dim lWorkbook As BExExcelApplication = CType(BExConnect.BExWorkbook, BExExcelApplication)
                    If Not lWorkbook Is Nothing Then
                        Return lWorkbook.SwitchModeToDesignMode()
                    End If
                End If
            End If
            Return False
        End If
    End Function

#Region "Create"

    Private Shared Sub Create()
        ' Any failure while building the bars is traced and rethrown wrapped as
        ' CriticalProgramError; pCreateBExMenu stays True in that case.
        Try
            CreateToolbar()
            CreateMenu()
            pCreateBExMenu = False
        Catch ex As System.Exception
            BExExcelTraceListener.WriteExceptionToTrace(ex)
            Throw New System.Exception("CriticalProgramError", ex)
        End Try
    End Sub

    Private Shared Function CreatePicture(ByVal iImage As dramevel.bi.et.common.BExSharedImageList.BExImage) As stdole.IPictureDisp
        Try
            ' Excel versions above 11 get the cached recoloured picture; older versions load the
            ' image straight from the stream each time, uncached. The two caught exception kinds
            ' are traced and yield Nothing, so the button ends up without a picture.
            If BExConnect.ExcelVersion > 11 Then
                Return CreatePictureFuchsiaEliminated(iImage)
            Else
                Return BExAxHost.IPictureDisp(Drawing.Image.FromStream(BExSharedImageList.ImageStream(iImage)))
            End If
        Catch ex As NullReferenceException
            Trace.WriteLine("BExMenu.CreatePicture:  NullReferenceException" & ex.Message)
            Trace.Flush()
        Catch ex As System.Threading.ThreadStateException
            Trace.WriteLine("BExMenu.CreatePicture:" & _
                            " System.Threading.ThreadStateException" & ex.Message)
            Trace.Flush()
        End Try
        Return Nothing
    End Function

    Private Shared Function CreatePictureFuchsiaEliminated(ByVal iImage As dramevel.bi.et.common.BExSharedImageList.BExImage) As stdole.IPictureDisp
        ' On the first request for an image, every pixel is copied and pure fuchsia or pure white
        ' pixels are replaced by a background colour chosen from the current colour scheme. The
        ' result is cached per image, so a later scheme change does not re-render an image already
        ' built.
        If Not pPicturesFuchsiaEliminated.Contains(iImage) Then
            Dim lBitmap As New Bitmap(Drawing.Image.FromStream(BExSharedImageList.ImageStream(iImage)))
            Dim lNewPicture As New Bitmap(lBitmap.Width, lBitmap.Height)
            Dim lReplacementColor As Color
            Select Case BExConnect.ColorScheme
                Case BExConnect.BExColorScheme.Black
                    lReplacementColor = Color.FromArgb(255, 203, 208, 212)
                Case BExConnect.BExColorScheme.Blue
                    lReplacementColor = Color.FromArgb(255, 219, 232, 249)
                Case BExConnect.BExColorScheme.Silver
                    lReplacementColor = Color.FromArgb(255, 235, 240, 239)
            End Select
            Dim lCurrentPixel As Color
            For x = 0 To lBitmap.Width - 1
                For y = 0 To lBitmap.Height - 1
                    lCurrentPixel = lBitmap.GetPixel(x, y)
                    ' Only R, G and B are compared, so alpha is ignored; a pixel of 255,255,255
                    ' matches white whatever its alpha. And and Or here evaluate both sides.
                    If ((lCurrentPixel.R = Color.Fuchsia.R And lCurrentPixel.G = Color.Fuchsia.G And _
                    lCurrentPixel.B = Color.Fuchsia.B) Or _
                    (lCurrentPixel.R = Color.White.R And lCurrentPixel.G = Color.White.G And _
                    lCurrentPixel.B = Color.White.B)) Then
                        lCurrentPixel = lReplacementColor
                    End If
                    lNewPicture.SetPixel(x, y, lCurrentPixel)
                Next
            Next
            pPicturesFuchsiaEliminated.Add(iImage, BExAxHost.IPictureDisp(lNewPicture))
        End If
        Return CType(pPicturesFuchsiaEliminated.Item(iImage), stdole.IPictureDisp)
    End Function

    Private Shared Function CreatePictureMask(ByVal iImage As dramevel.bi.et.common.BExSharedImageList.BExImage) As stdole.IPictureDisp
        ' The mask is built once per image and cached. White and fuchsia pixels get the remove
        ' colour and every other pixel gets black. On versions above 11 the remove colour is also
        ' black, so the whole mask is black and the background is handled by the recoloured
        ' picture instead.
        If Not pPicturesAndMasks.Contains(iImage) Then
            Dim lBitmap As New Bitmap(Drawing.Image.FromStream(BExSharedImageList.ImageStream(iImage)))
            Dim lMask As New Bitmap(lBitmap.Width, lBitmap.Height)
            Dim lMaskRemoveColor As Color
            ' Excel version 11 or lower marks removed pixels white in the mask; for example, on
            ' version 11 a white source pixel becomes a white mask pixel.
            If (BExConnect.ExcelVersion > 11) Then
                lMaskRemoveColor = Color.Black
            Else
                lMaskRemoveColor = Color.White
            End If
            Dim lMaskCurrentColor As Color
            For x = 0 To lBitmap.Width - 1
                For y = 0 To lBitmap.Height - 1
                    lMaskCurrentColor = lBitmap.GetPixel(x, y)
                    If (lMaskCurrentColor.R = Color.White.R And lMaskCurrentColor.G = Color.White.G And _
                    lMaskCurrentColor.B = Color.White.B) Then
                        lMask.SetPixel(x, y, lMaskRemoveColor)
                    Else
                        lMask.SetPixel(x, y, Color.Black)
                    End If
                    ' Applied after the white check: a fuchsia pixel first received black in the
                    ' Else branch, and this overwrites it with the remove colour.
                    If (lMaskCurrentColor.R = Color.Fuchsia.R And lMaskCurrentColor.G = Color.Fuchsia.G And _
                    lMaskCurrentColor.B = Color.Fuchsia.B) Then
                        lMask.SetPixel(x, y, lMaskRemoveColor)
                    End If
                Next
            Next
            pPicturesAndMasks.Add(iImage, BExAxHost.IPictureDisp(lMask))
        End If
        Return CType(pPicturesAndMasks.Item(iImage), stdole.IPictureDisp)
    End Function

    ''' <summary>
    ''' The design toolbox is built before the analysis toolbox. An exception in either one
    ''' propagates to Create.
    ''' </summary>
    Private Shared Sub CreateToolbar()
        CreateToolbarControls()
        CreateToolbarNavigation()
    End Sub

    Private Shared Sub CreateToolbarControls()
        ' Any existing bar with the live name is deleted first so the renamed template does not
        ' collide with one left over. The template lookup is indexed directly, not through
        ' Toolbar, so a missing template throws into Create.
        BExConnect.DeleteToolbar(cToolbarControls)
        BExConnect.ExcelApplication.CommandBars(cToolbarControlsTemplate).Name = cToolbarControls

        If (Not (ToolbarControls Is Nothing)) Then
            ApplyRegistrySettingsToToolbar(ToolbarControls)
        End If

        ' Every button is configured as enabled here; Update, which runs after Create in
        ' CreateBExMenu, brings them in line with the actual state.
        AddToolbarButton(ToolbarControls, _
                         cToolbarButtonToggleDesignMode, _
                         BExAddInTexts.DesignMode, _
                         BExImage.EtRadarScreen, _
                         CMD.ToggleDesignMode.ToString, _
                         True)

        AddToolbarButton(ToolbarControls, _
                         cToolbarButtonInsertControlGrid, _
                         BExAddInTexts.InsertAnAnalysisGrid, _
                         BExImage.IcnItemGrid, _
                         CMD.InsertControlGrid.ToString, _
                         True)

        AddToolbarButton(ToolbarControls, _
                         cToolbarButtonInsertControlNavigation.ToString, _
                         BExAddInTexts.InsertNavigationPane, _
                         CType(400, BExImage), _
                         CMD.InsertControlNavigation.ToString, _
                         True)

        AddToolbarButton(ToolbarControls, _
                         cToolbarButtonInsertControlFilter.ToString, _
                         BExAddInTexts.InsertListOfFilters, _
                         BExImage.IcnItemFilter, _
                         CMD.InsertControlFilter.ToString, _
                         True)

        AddToolbarButton(ToolbarControls, _
                         cToolbarButtonInsertControlButton.ToString, _
                         BExAddInTexts.InsertButton, _
                         BExImage.IcnItemButton, _
                         CMD.InsertControlButton.ToString, _
                         True)

        AddToolbarButton(ToolbarControls, _
                         cToolbarButtonInsertControlDropdown.ToString, _
                         BExAddInTexts.InsertDropDownBox, _
                         BExImage.IcnItemDropdown, _
                         CMD.InsertControlDropdown.ToString, _
                         True)

        AddToolbarButton(ToolbarControls, _
                         cToolbarButtonInsertControlCheckbox.ToString, _
                         BExAddInTexts.InsertCheckboxGroup, _
                         BExImage.IcnItemCheckbox, _
                         CMD.InsertControlCheckBox.ToString, _
                         True)

        AddToolbarButton(ToolbarControls, _
                         cToolbarButtonInsertControlRadioButton.ToString, _
                         BExAddInTexts.InsertRadioButtonGroup, _
                         BExImage.IcnItemRadiobuttonGrp, _
                         CMD.InsertControlRadioButton.ToString, _
                         True)

        AddToolbarButton(ToolbarControls, _
                         cToolbarButtonInsertControlConditions.ToString, _
                         BExAddInTexts.InsertListOfConditions, _
                         BExImage.IcnItemCondition, _
                         CMD.InsertControlConditions.ToString, _
                         True)

        AddToolbarButton(ToolbarControls, _
                         cToolbarButtonInsertControlExceptions.ToString, _
                         BExAddInTexts.InsertListofExceptions, _
                         BExImage.IcnItemExcpt, _
                         CMD.InsertControlExceptions.ToString, _
                         True)

        AddToolbarButton(ToolbarControls, _
                         cToolbarButtonInsertControlText.ToString, _
                         BExAddInTexts.InsertText, _
                         BExImage.IcnItemTextelement, _
                         CMD.InsertControlText.ToString, _
                         True)

        AddToolbarButton(ToolbarControls, _
                         cToolbarButtonInsertControlMessages.ToString, _
                         BExAddInTexts.InsertMessages, _
                         BExImage.IcnItemMessages, _
                         CMD.InsertControlMessages.ToString, _
                         True)

        ' Workbook settings on the design toolbox reuses the image of the global settings button
        ' on the analysis toolbox.
        AddToolbarButton(ToolbarControls, _
                         cToolbarButtonWorkbookProperties.ToString, _
                         BExAddInTexts.WorkbookSettings, _
                         BExImage.IcnToolWorkbookSettings, _
                         CMD.WorkbookProperties.ToString, _
                         True)

    End Sub

    Private Shared Sub CreateToolbarNavigation()
        BExConnect.DeleteToolbar(cToolbarNavigation)
        ' Same delete-then-rename sequence as the design toolbox, using the analysis template.
        BExConnect.ExcelApplication.CommandBars(cToolbarNavigationTemplate).Name = cToolbarNavigation

        If (ToolbarNavigation IsNot Nothing) Then
            ApplyRegistrySettingsToToolbar(ToolbarNavigation)
        End If

        Dim lToolbarNavigationButtonLogo As Object = Nothing
        ' The splash button stays on the bar but is hidden; it is not wired to any command.
        lToolbarNavigationButtonLogo = ToolbarNavigation.Controls(cToolbarButtonSplash)
        lToolbarNavigationButtonLogo.Visible = False

        AddToolbarButton(ToolbarNavigation, _
                         cToolbarButtonOpen, _
                         BExAddInTexts.Open, _
                         BExImage.IcnToolOpen, _
                         CMD.Open.ToString, _
                         True)

        AddToolbarButton(ToolbarNavigation, _
                         cToolbarButtonSave, _
                         BExAddInTexts.Save, _
                         BExImage.IcnToolSave, _
                         CMD.Save.ToString, _
                         True)

        ' The Refresh button is wired to the RefreshSub command, while the variables button has
        ' its own RefreshVariables command.
        AddToolbarButton(ToolbarNavigation, _
                         cToolbarButtonRefreshQuery, _
                         BExAddInTexts.Refresh, _
                         BExImage.IcnToolRefresh, _
                         CMD.RefreshSub.ToString, _
                         True)

        AddToolbarButton(ToolbarNavigation, _
                         cToolbarButtonRefreshVariables, _
                         BExAddInTexts.ChangeVariableValues, _
                         BExImage.IcnToolRefreshFilter, _
                         CMD.RefreshVariables.ToString, _
                         True)

        AddToolbarButton(ToolbarNavigation, _
                         cToolbarButtonTools, _
                         BExAddInTexts.Tools, _
                         BExImage.IcnToolTools, _
                         CMD.Tools.ToString, _
                         True)

        AddToolbarButton(ToolbarNavigation, _
                         cToolbarButtonGlobalSettings, _
                         BExAddInTexts.GlobalSettings, _
                         BExImage.IcnToolWorkbookSettings, _
                         CMD.GlobalSettings.ToString, _
                         True)

        ' Both connection buttons are configured, and each runs the opposite of its state: the
        ' connected button runs ConnectionDisConnect and the disconnected button runs
        ' ConnectionConnect.
        AddToolbarButton(ToolbarNavigation, _
                         cToolbarButtonConnectionConnected, _
                         BExAddInTexts.SystemInformation, _
                         BExImage.IcnToolInstConn, _
                         CMD.ConnectionDisConnect.ToString, _
                         True)

        AddToolbarButton(ToolbarNavigation, _
                         cToolbarButtonConnectionDisConnected, _
                         BExAddInTexts.Connect, _
                         BExImage.IcnToolDiscoClient, _
                         CMD.ConnectionConnect.ToString, _
                         True)

        ' The About button is captioned with the Help text but runs the About command.
        AddToolbarButton(ToolbarNavigation, _
                         cToolbarButtonAbout, _
                         BExAddInTexts.Help, _
                         BExImage.IcnToolHelp, _
                         CMD.About.ToString, _
                         True)

    End Sub

#End Region

#End Region
End Class
