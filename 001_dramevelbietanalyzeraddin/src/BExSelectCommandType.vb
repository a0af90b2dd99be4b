' A first wizard step where the user picks a command category (planning, workbook or data
' provider), and the wizard then gets the matching next step from Next. The Friend constructor
' runs designer setup and Init, then stores the application and seeds the embedded data provider
' display with the active provider's name. SupportsNext and Next each resolve the displayed
' provider name through Application.DataProviders. Option and provider changes raise AdjustButtons
' so the host asks the Support functions again. As the opening step it supports neither Back nor
' Finish.
Imports dramevel.bi.et.analyzer.api

<CLSCompliant(False)> Public Class BExSelectCommandType
    Inherits System.Windows.Forms.UserControl
    Implements BExWizStepControl

#Region "Properties"
    ''' <summary>
    ''' Assigned only by the Friend constructor. The private parameterless constructor leaves it
    ''' Nothing.
    ''' </summary>
    Private pApplication As BExExcelApplication
    Public ReadOnly Property Application() As BExExcelApplication Implements BExWizStepControl.Application
        Get
            Return pApplication
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Private, so outside code must use the Friend constructor that supplies the application. Init
    ''' runs here before pApplication is set, so nothing in Init may read Application.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Init()
        '
    End Sub
    Friend Sub New(ByVal iApplication As BExExcelApplication)
        Me.New()

        'Set the Properties
        pApplication = iApplication
        '
        SetProperties()
        '
    End Sub
    '
    Private Sub SetProperties()
        '
        Dim mDataProvider As String = ""

        ' When there is no active provider, the display receives an empty name, which SupportsNext
        ' and Next treat as no provider chosen.
        If Not Application.ActiveDataProvider Is Nothing Then
            mDataProvider = Application.ActiveDataProvider.Name
        End If
        '
        pDataProviderDisplay.SetProperties(pApplication, mDataProvider)
        '
    End Sub
    '
#End Region

#Region "ControlInterface"
    '
    Public Function Control() As System.Windows.Forms.UserControl Implements BExWizStepControl.Control
        '
        Return Me
    End Function
    ''' <summary>
    ''' The host does not reach this in normal flow, since SupportsFinish returns False.
    ''' </summary>
    Public Function Finish(ByRef eText As String) As BExDeSer_ItemProp() Implements BExWizStepControl.Finish
        '
        Throw New System.Exception("Not Supported")
    End Function

    ''' <summary>
    ''' Raised by the handlers below. The wizard host subscribes through the interface to refresh
    ''' its Back, Next and Finish buttons.
    ''' </summary>
    Private Event BExWizStepControl_AdjustButtons As BExWizStepControl.AdjustButtonsEventHandler Implements BExWizStepControl.AdjustButtons

    ''' <summary>
    ''' Throws because this is the opening step and SupportsBack returns False.
    ''' </summary>
    Public Function LastControl() As BExWizStepControl Implements BExWizStepControl.LastControl
        Throw New System.Exception("Not Supported")
    End Function
    ''' <summary>
    ''' Each created step gets this control as its parent, which later serves as its Back target and
    ''' its Application source.
    ''' </summary>
    Public Function [Next]() As BExWizStepControl Implements BExWizStepControl.Next
        '
        If rbPlanning.Checked = True Then
            '
            Return New BExPlanningCommand(CType(Me, BExWizStepControl))
            '
        ElseIf rbWorkbook.Checked = True Then
            '
            Return New BExWorkbookSpecificCommand(CType(Me, BExWizStepControl))
            '
        ElseIf rbDataProvider.Checked = True Then
            '
            Dim mDataProvider As BExDataProvider = Nothing

            ' With a blank name the provider step is created with Nothing. SupportsNext returns
            ' False in that case, so the host normally never gets here.
            If pDataProviderDisplay.DataProviderName <> "" Then
                '
                mDataProvider = Application.DataProviders.Item(pDataProviderDisplay.DataProviderName)
                '
            End If
            '
            Return New BExDPSpecificCommand(CType(Me, BExWizStepControl), mDataProvider)
            '
        Else
            '
            Throw New System.Exception("NotSupported")
            '
        End If
        '
    End Function
    Public Function SupportsBack() As Boolean Implements BExWizStepControl.SupportsBack
        '
        Return False
        '
    End Function
    Public Function SupportsFinish() As Boolean Implements BExWizStepControl.SupportsFinish
        '
        Return False
        '
    End Function
    Public Function SupportsNext() As Boolean Implements BExWizStepControl.SupportsNext
        '
        Dim mDataProvider As BExDataProvider = Nothing

        ' The provider is looked up again on every call rather than cached, so the Next button
        ' follows the display's current selection.
        If pDataProviderDisplay.DataProviderName <> "" Then
            '
            mDataProvider = Application.DataProviders.Item(pDataProviderDisplay.DataProviderName)
            '
        End If
        ' Example: with the data provider option checked and an empty provider name, mDataProvider
        ' stays Nothing and Next is disabled.
        If rbDataProvider.Checked = True And mDataProvider Is Nothing Then

            Return False
            '
        Else

            ' True whenever any option is checked. InitProperties checks the workbook option, so
            ' Next starts enabled.
            Return (rbDataProvider.Checked = True _
                    Or rbPlanning.Checked = True _
                    Or rbWorkbook.Checked = True)
            '
        End If
        '
    End Function
    '
#End Region

#Region "Control"
    '
#Region "Init"
    Private Sub Init()
        '
        InitAccessibility()
        InitTexts()
        InitProperties()
        '
    End Sub
    Private Sub InitAccessibility()
        '
    End Sub

    Private Sub InitTexts()
        '
        gbxCommandType.Text = BExAddInTexts.SelectCommandType
        rbDataProvider.Text = BExAddInTexts.DataProviderSpecificCommand
        rbPlanning.Text = BExAddInTexts.PlanningSpecificCommand
        rbWorkbook.Text = BExAddInTexts.WorkbookSpecificCommand
        '
    End Sub
    ''' <summary>
    ''' Setting a default here means Next is usable without any user action.
    ''' </summary>
    Private Sub InitProperties()
        '
        rbWorkbook.Checked = True
        '
    End Sub
    '
#End Region

#Region "EventHandlers"

    ''' <summary>
    ''' Entering the group box also refreshes the host's buttons.
    ''' </summary>
    Private Sub gbxCommandType_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles gbxCommandType.Enter
        RaiseEvent BExWizStepControl_AdjustButtons()
    End Sub
    ''' <summary>
    ''' A provider change can turn Next on or off while the data provider option is selected.
    ''' </summary>
    Private Sub pDataProviderDisplay_DataProviderChanged() Handles pDataProviderDisplay.DataProviderChanged
        '
        RaiseEvent BExWizStepControl_AdjustButtons()
        '
    End Sub

    Private Sub rbDataProvider_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDataProvider.CheckedChanged
        '
        RaiseEvent BExWizStepControl_AdjustButtons()
        '
    End Sub

    Private Sub rbWorkbook_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbWorkbook.CheckedChanged
        '
        RaiseEvent BExWizStepControl_AdjustButtons()
        '
    End Sub

#End Region

#End Region
End Class
