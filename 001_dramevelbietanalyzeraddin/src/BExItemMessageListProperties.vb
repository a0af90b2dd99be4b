' A Windows Forms dialog that edits the settings of a message list item in an Excel workbook. At
' load it builds the context menu panel and then reads the item's serialized parameters into the
' range, clipping and context menu panels and into the name and checkbox controls. On OK it
' gathers the controls into a new parameter set tagged SET_PROPERTIES. If the application reports
' the chosen range as occupied, it rejects the set; otherwise it passes the set to the application
' and hides the form. A shared field remembers the last selected tab for the next dialog.
Imports dramevel.bi.et.analyzer.addin.BExAddInTexts
Imports dramevel.bi.et.analyzer.api
Imports System.Windows
Imports System.Drawing
Imports System.Resources

<CLSCompliant(False)> Public Class BExItemMessageListProperties
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
	''' <summary>
	''' Runs the designer setup and then Init. The Friend constructor sets pItem only after this
	''' returns, so nothing called from Init may rely on pItem.
	''' </summary>
	Private Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		'Add any initialization after the InitializeComponent() call
        Init()
    End Sub
#End Region

    ''' <summary>
    ''' Shared by every instance and written only when OK is pressed. Until then it is Nothing,
    ''' which VB compares equal to "", so the first dialog opens on the first tab.
    ''' </summary>
    Private Shared psDefaultTabName As String

    Private pItem As BExExcelItem

#Region "Methods"

    ''' <summary>
    ''' pItem is set after Me.New, so it is available by the time Load builds the context menu panel
    ''' and calls SetProperties.
    ''' </summary>
    Friend Sub New(ByVal iItem As BExExcelItem)

        Me.New()
        pItem = iItem

    End Sub

    ''' <summary>
    ''' The three panels add their entries first. Each checkbox is then written at index 0 as "X"
    ''' when checked and as an empty string otherwise, and the item name is trimmed.
    ''' </summary>
    Private Sub GetProperties(ByVal iParameter As BExParameter)

        pRangeDisplay.GetProperties(iParameter)

        pClippingDisplay.GetProperties(iParameter)

        pContextMenuDisplay.GetProperties(iParameter)

        iParameter.Add("ITEM_NAME", 0, Trim(tbxItemName.Text))

        If cbxAutoFit.Checked = True Then
            iParameter.Add("AUTOFIT", 0, "X")
        Else
            iParameter.Add("AUTOFIT", 0, "")
        End If

        If cbxDisplayWarnings.Checked = True Then
            iParameter.Add("DISPLAYWARNINGS", 0, "X")
        Else
            iParameter.Add("DISPLAYWARNINGS", 0, "")
        End If

        If cbxDisplayInformation.Checked = True Then
            iParameter.Add("DISPLAYINFORMATION", 0, "X")
        Else
            iParameter.Add("DISPLAYINFORMATION", 0, "")
        End If

        If cbxDisplaySuccess.Checked = True Then
            iParameter.Add("DISPLAYSUCCESS", 0, "X")
        Else
            iParameter.Add("DISPLAYSUCCESS", 0, "")
        End If

    End Sub


    ''' <summary>
    ''' The clipping panel receives Nothing instead of the copied parameter set, while the range and
    ''' context menu panels receive it.
    ''' </summary>
    Private Sub SetProperties(ByVal iItem As BExExcelItem)

        pItem = iItem
        Dim lParameter As BExParameter = BExExcelItem.CopyTo(iItem.Serialize)

        pRangeDisplay.SetProperties(iItem, lParameter)

        pClippingDisplay.SetProperties(iItem, Nothing)

        pContextMenuDisplay.SetProperties(iItem, lParameter)

        tbxItemName.Text = lParameter.Item("ITEM_NAME", 0)


        Try
            ' If the cast or any property read throws, the exception is swallowed. Checkboxes
            ' assigned before the failure keep their new values, and the rest keep their current
            ' ones.
            With CType(iItem, BExItemMessageList)
                cbxAutoFit.Checked = .AutoFit
                cbxDisplayWarnings.Checked = .DisplayWarning
                cbxDisplaySuccess.Checked = .DisplaySuccess
                cbxDisplayInformation.Checked = .DisplayInformation
            End With
        Catch ex As Exception
            ' to be downwards compatible
            Dim tt As Exception = ex
        End Try

    End Sub

    ''' <summary>
    ''' This method initializes the component.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub Init()

        ' The tab is removed before anything else, so it is never shown and SetSelectedTabstrip
        ' can never select it. It still receives its panel in Load and its text in InitTexts.
        tabCtrlProperties.TabPages.Remove(tabContextMenu)

        InitAccessibility()

        InitHelpInfo()

        InitIcons()

        InitTexts()

        InitTooltips()

        SetSelectedTabstrip()

    End Sub

    Private Sub InitAccessibility()

    End Sub

    ''' <summary>
    ''' This method initializes the help provider.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub InitHelpInfo()

        ' The help namespace is set only while a connection exists; otherwise the form has no help
        ' target.
        If Communication.CommunicationFactory.Connected Then
            Me.hlpMessage.HelpNamespace = Communication.BExURLServices.GetDocuUrl(Communication.BExURLServices.BExTopic.BExTopicProperties, "", Nothing)
            Me.hlpMessage.SetHelpNavigator(Me, HelpNavigator.Index)
        End If

    End Sub

    ''' <summary>
    ''' This method initializes all icons.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub InitIcons()

        ' Reads the icon stored under "$this.Icon" in this form's own resources.
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BExItemMessageListProperties))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)

    End Sub

    ''' <summary>
    ''' This method gets all applicable texts.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub InitTexts()

        Me.Text = MessageProperties
        lblItemName.Text = MessageName
        btnCancel.Text = Cancel
        btnOkay.Text = Ok
        tabGeneral.Text = General
        tabClipping.Text = Clipping
        tabContextMenu.Text = BExAddInTexts.ContextMenu
        cbxAutoFit.Text = AutoFit
        cbxDisplayWarnings.Text = DisplayWarnings
        cbxDisplaySuccess.Text = DisplaySuccessMessages
        cbxDisplayInformation.Text = DisplayInformation

    End Sub

    ''' <summary>
    ''' This method gets all tooltip texts.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub InitTooltips()

        ' Calls the hover handler directly so the tooltip holds the name box's current text. Later
        ' hovers refresh it after the item name is loaded.
        tbxItemName_MouseHover(Me, Nothing)

    End Sub

    ''' <summary>
    ''' The RANGE entry is not written by this form's own controls, so GetProperties must run first
    ''' to let the range panel supply it.
    ''' </summary>
    Private Function IsAddressOccupied(ByVal iParameter As BExParameter) As Boolean

        Dim lRange As Object = BExRange.GetRange(pItem.WorkbookName, _
                                                        pItem.WorksheetName, _
                                                        iParameter.Item("RANGE", 0))

        Return pItem.Application.Item(lRange, pItem)

    End Function

    ''' <summary>
    ''' This method sets the selected tabstrip which should be displayed
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub SetSelectedTabstrip()

        ' For example, if OK was last pressed on the Clipping tab, that tab's Name is stored and
        ' the next dialog opens there. A name that matches no tab leaves the selection unchanged.
        If psDefaultTabName <> "" Then

            For Each lTabPage As TabPage In tabCtrlProperties.TabPages

                If psDefaultTabName = lTabPage.Name Then
                    tabCtrlProperties.SelectedTab = lTabPage
                End If

            Next lTabPage

        Else

            tabCtrlProperties.SelectedTab = tabCtrlProperties.TabPages.Item(0)

        End If

    End Sub

#End Region

#Region "Event Handlers"

    Private Sub BExItemMessageListProperties_Load(ByVal sender As Object, _
                                                  ByVal e As System.EventArgs) _
    Handles MyBase.Load

        ' The panel is built here rather than in the designer code because its constructor needs
        ' pItem.
        Me.pContextMenuDisplay = New BExContextMenuDisplay(pItem)
        Me.tabContextMenu.Controls.Add(Me.pContextMenuDisplay)

        Me.pContextMenuDisplay.Location = New System.Drawing.Point(8, 8)
        Me.pContextMenuDisplay.Name = "pContextMenuDisplay"
        Me.pContextMenuDisplay.Size = New System.Drawing.Size(336, 192)
        Me.pContextMenuDisplay.TabIndex = 0

        ' Must follow the panel's creation, because SetProperties calls
        ' pContextMenuDisplay.SetProperties.
        SetProperties(pItem)

    End Sub

    Private Sub btnOkay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOkay.Click

        ' The tab is saved before the occupancy check, so a rejected OK still remembers it.
        psDefaultTabName = tabCtrlProperties.SelectedTab.Name

        Dim lParameter As New BExParameter
        lParameter.Add("CMD", 0, "SET_PROPERTIES")
        GetProperties(lParameter)

        If IsAddressOccupied(lParameter) Then
            MsgBox(TheCellIsAlreadyOccupiedByAnItemChooseADifferentCell, MsgBoxStyle.Information, BusinessExplorer)
        Else

            pItem.Application.Process(lParameter)

            ' The form is hidden, not closed, so the instance and its controls remain.
            Me.Hide()

        End If

    End Sub

    ''' <summary>
    ''' Any failure is rethrown as a generic exception that carries the original as its inner
    ''' exception.
    ''' </summary>
    Private Sub cmdInvokeWBProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lFrmWBProp As BExWBProperties
        Try
            lFrmWBProp = New BExWBProperties(pItem.Application)
            lFrmWBProp.Show()
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try

    End Sub

    Private Sub pRangeDisplay_RangeEntered(ByVal iCorrect As Boolean) Handles pRangeDisplay.RangeEntered

        ' OK stays enabled only while the range panel reports a valid range.
        btnOkay.Enabled = iCorrect

    End Sub

    Private Sub tbxItemName_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles tbxItemName.MouseHover

        ttpMessageListProperty.SetToolTip(Me.tbxItemName, Me.tbxItemName.Text)

    End Sub

#End Region

End Class
