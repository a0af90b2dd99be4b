' A user control for choosing which data provider of an Excel BEx application a dialog works on,
' and for creating, changing or deleting data providers from it. SetProperties fills the dropdown
' from the application's DataProviders collection and loads the chosen provider's query
' description into pQueryDescription. Every selection then passes through the write-only
' SetDataProviderName setter, which stores the name, updates the dropdown text, resolves
' pDataProvider and enables or disables the buttons. The create and change dialogs receive
' pQueryDescription and may alter it. DataProviderChanged tells the host about changes, and
' GetProperties exports the selected name as the DATA_PROVIDER parameter.
Option Explicit On

Imports System.Windows.Forms
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.BExOpenSaveServices

<CLSCompliant(False)> _
Partial Public Class BExDataProviderDisplay
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised after a delete, after every dropdown selection change, and after a change dialog only
    ''' when the query technical name differs afterwards; a successful create does not raise it.
    ''' </summary>
    Public Event DataProviderChanged()


    'Das Dataprovider-Object
    Private pApplication As BExApplication = Nothing
    ''' <summary>
    ''' Normalised by SetDataProviderName, so after any set it holds "" rather than Nothing; the
    ''' second constructor assigns it directly before SetProperties runs the setter.
    ''' </summary>
    Private pDataProviderName As String = Nothing
    ''' <summary>
    ''' Cached lookup of pDataProviderName, refreshed only by SetDataProviderName and only while
    ''' pApplication is set; otherwise it keeps its previous value.
    ''' </summary>
    Private pDataProvider As BExDataProvider = Nothing

#Region "Properties"
    Public ReadOnly Property DataProvider() As BExDataProvider
        Get
            ' May be Nothing when no name is selected or the name is not found in the application.
            Return Me.pDataProvider
        End Get
    End Property

    ''' <summary>
    ''' Returns "" when the provider is fully usable, otherwise the message for the first failed
    ''' check in this order: name set, provider found, online, query assigned, request present,
    ''' variables submitted. For example, an existing offline provider yields the refresh text, ". "
    ''' and the note that dimensions are fetched once variables are filled.
    ''' </summary>
    Public ReadOnly Property DataProviderInfo() As String
        Get
            Dim xMsg As String = ""
            If (DataProviderName Is Nothing) OrElse (DataProviderName = "") Then
                xMsg = BExAddInTexts.DataProviderNotAssigned
            Else
                Dim xDataprovider As BExDataProvider = Nothing
                ' Looked up afresh on each call instead of using the cached pDataProvider, so the
                ' result reflects the collection's current contents.
                xDataprovider = pApplication.DataProviders.Item(DataProviderName)
                If xDataprovider Is Nothing Then
                    xMsg = BExAddInTexts.DataProviderNotAssigned
                Else
                    If xDataprovider.Online = False Then
                        xMsg = BExAddInTexts.RefreshThisQuery
                        xMsg &= ". " & BExAddInTexts.DimensionsWillBeFetchedOnceTheVariablesAreFilled
                    Else
                        If Me.IsQueryAssigned = False Then
                            xMsg = BExAddInTexts.InfoProviderNotAssignedToDataProvider
                        Else
                            If xDataprovider.Request Is Nothing Then
                                xMsg = BExAddInTexts.InfoProviderNotAssignedToDataProvider
                            Else
                                ' Reached only for an online, assigned provider with a request, so
                                ' the variables message is the last remaining reason the
                                ' dimensions are unavailable.
                                If xDataprovider.Application.VariableContainer.Submitted = False Then
                                    xMsg = BExAddInTexts.ThereAreVariablesPleaseChangeVariableValues
                                    xMsg &= BExAddInTexts.DimensionsWillBeFetchedOnceTheVariablesAreFilled
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            Return xMsg
        End Get
    End Property

    Public Property DataProviderLabel() As String
        Get
            Return lblDataProvider.Text
        End Get
        Set(ByVal Value As String)
            lblDataProvider.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting goes through SetDataProviderName, so external callers get the same Nothing-to-""
    ''' normalisation and button updates as internal ones.
    ''' </summary>
    Public Property DataProviderName() As String
        Get
            Return Me.pDataProviderName
        End Get
        Set(ByVal Value As String)
            Me.SetDataProviderName = Value
        End Set
    End Property

    ''' <summary>
    ''' Null-safe wrapper around the cached provider; returns Nothing instead of failing when no
    ''' provider is resolved.
    ''' </summary>
    Public ReadOnly Property DataProviderRequest() As BExRequest
        Get
            If Me.pDataProvider Is Nothing Then
                Return Nothing
            Else
                Return Me.pDataProvider.Request
            End If
        End Get
    End Property

    ''' <summary>
    ''' False for an empty name or a name that is missing from the collection; otherwise the
    ''' provider's own IsAssigned flag.
    ''' </summary>
    Public ReadOnly Property IsQueryAssigned() As Boolean
        Get
            Dim xDataProvider As BExDataProvider = Nothing

            If (Me.pDataProviderName IsNot Nothing) _
                AndAlso (Me.pDataProviderName <> "") Then

                xDataProvider = Me.pApplication.DataProviders.Item(Me.pDataProviderName)
            End If

            If xDataProvider Is Nothing Then
                Return False
            Else
                Return xDataProvider.IsAssigned
            End If

        End Get
    End Property

    Private WriteOnly Property SetDataProviderName() As String
        Set(ByVal Value As String)

            ' Resetting to "" first makes Nothing map to "", which the button logic below and
            ' DataProviderInfo treat as "no provider".
            Me.pDataProviderName = ""

            If Not Value Is Nothing Then
                Me.pDataProviderName = Value
            End If

            Me.drdnDataProviderName.Text = Me.pDataProviderName
            ' Without an application the lookup is skipped and pDataProvider keeps whatever it
            ' held before.
            If Not pApplication Is Nothing Then pDataProvider = pApplication.DataProviders.Item(Me.pDataProviderName)

            'btns enablen / disablen
            If Me.pDataProviderName = "" Then
                Me.btnDataProviderChange.Enabled = False
                Me.btnDataProviderDelete.Enabled = False
            Else
                Me.btnDataProviderDelete.Enabled = True
                ' With this option active, Change is enabled for any named provider; otherwise
                ' only when the resolved provider exists and is online. Delete needs only a
                ' non-empty name.
                If BExUtil.isActiveANA_DESIGNMODE_OPT Then
                    Me.btnDataProviderChange.Enabled = True
                Else
                    If pDataProvider IsNot Nothing AndAlso pDataProvider.Online = True Then
                        Me.btnDataProviderChange.Enabled = True
                    Else
                        Me.btnDataProviderChange.Enabled = False
                    End If
                End If
            End If

        End Set

    End Property
#End Region

#Region "Member"

    ''' <summary>
    ''' Shared state handed to the create and change dialogs; Init marks it as a query object, and
    ''' SetDataProviderProperties either clears its fields or replaces it with the provider's
    ''' QueryDescription.
    ''' </summary>
    Private pQueryDescription As New OSObjectInformation

#End Region

#Region "CTOR, DTOR"
    ''' <summary>
    ''' Default Constructor aufgrund Form Designer. Call Default Constructor.
    ''' </summary>
	Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Must follow InitializeComponent because every Init step touches designer-created
        ' controls.
        Me.Init()

    End Sub

    ''' <summary>
    ''' CTOR 2
    ''' </summary>
    ''' <param name="iApplication"></param>
    ''' <param name="iDataProviderName"></param>
	Friend Sub New(ByVal iApplication As BExExcelApplication, ByVal iDataProviderName As String)
        Me.New()

        Me.pApplication = iApplication
        Me.pDataProviderName = iDataProviderName

        ' Runs the setter as well, so the name assigned above is normalised again and the buttons
        ' reflect it.
        Me.SetProperties(Me.pApplication, iDataProviderName)

    End Sub
#End Region


#Region "Private Methoden"
    ''' <summary>
    ''' Leer.
    ''' </summary>
    Private Sub ApplyProperties()
    End Sub

#End Region

#Region "Internal Methoden"
    ''' <summary>
    ''' Ermittelt den Dataprovidernamen. Dieser wird als Parameter gesetzt und kann so als solches
    ''' in der Formelanalyse bekannt gemacht werden.
    ''' </summary>
    ''' <param name="iParameter"></param>
    ''' <remarks></remarks>
    Friend Sub GetProperties(ByVal iParameter As BExParameter)
        'DataProvider -> Parameter setzen
        'siehe Ausw. dp sowie in Analyzer BExDataProviderItem.vb
        iParameter.Add("DATA_PROVIDER", 0, Me.DataProviderName)
    End Sub


    Friend Sub SetProperties(ByVal iApplication As BExExcelApplication, ByVal iDataProviderName As String)
        Me.pApplication = iApplication
        ' The dropdown is filled and the name set first; the query description is then resolved
        ' from the same name.
        Me.SetDataProviders(iApplication, iDataProviderName)
        Me.SetDataProviderProperties(Me.pApplication, iDataProviderName)
    End Sub
#End Region

#Region "Private GUI methoden"
    Private Sub Init()
        pQueryDescription.ObjType = BExObjects.BExObjectType.Query

        Me.InitAccessibility()
        Me.InitIcons()
        Me.InitTexts()
        Me.InitTooltips()

    End Sub

    Private Sub InitAccessibility()
        Me.btnDataProviderChange.AccessibleName = BExAddInTexts.ChangeDataProvider
        Me.btnDataProviderChange.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnDataProviderCreate.AccessibleName = BExAddInTexts.CreateDataProvider
        Me.btnDataProviderCreate.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnDataProviderDelete.AccessibleName = BExAddInTexts.DeleteDataProvider
        Me.btnDataProviderDelete.AccessibleRole = AccessibleRole.PushButton
    End Sub

    Private Sub InitIcons()
        Me.btnDataProviderCreate.ImageList = BExSharedImageList.SmallImageList
        Me.btnDataProviderCreate.ImageIndex = 447
        Me.btnDataProviderChange.ImageList = BExSharedImageList.SmallImageList
        Me.btnDataProviderChange.ImageIndex = 16
        Me.btnDataProviderDelete.ImageList = BExSharedImageList.SmallImageList
        Me.btnDataProviderDelete.ImageIndex = 368
    End Sub

    Private Sub InitTexts()
        Me.lblDataProvider.Text = BExAddInTexts.DataProvider
    End Sub

    Private Sub InitTooltips()
        ' Calls the hover handlers directly to register the tooltips up front; they ignore sender
        ' and e, so passing Nothing is harmless.
        Me.drdnDataProviderName_MouseHover(Me, Nothing)
        Me.btnDataProviderChange_MouseHover(Me, Nothing)
        Me.btnDataProviderCreate_MouseHover(Me, Nothing)
        Me.btnDataProviderDelete_MouseHover(Me, Nothing)
    End Sub

    Private Sub ProcessChangeDataProvider()
        Try
            Dim xDataProvider As BExDataProvider
            ' Captured before the dialog so a change can be detected by comparing the technical
            ' name afterwards.
            Dim xOldQueryUniqueName As String = Me.pQueryDescription.ObjTechName

            xDataProvider = BExChangeDataProvider.ChangeDataProvider(Me, Me.pApplication, Me.drdnDataProviderName.Text, Me.pQueryDescription)
            ' The name is updated and the event raised only when the dialog changed the query's
            ' technical name; an unchanged result leaves the selection as it was.
            If Not (xOldQueryUniqueName = pQueryDescription.ObjTechName) Then
                Me.SetDataProviderName = xDataProvider.Name
                RaiseEvent DataProviderChanged()
            End If

        Catch e As BExApplication.BExConnectionLostException
            ' A lost server connection closes the hosting form instead of propagating.
            Me.ParentForm.Close()
        Catch t As System.Threading.ThreadAbortException
            Throw (t)
        Catch ex As Exception
            ' Any other failure is wrapped with the "CriticalProgramError" message and the
            ' original as inner exception.
            Throw New Exception("CriticalProgramError", ex)
        Finally
            Me.ParentForm.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ProcessCreateDataprovider()
        Dim xDataProvider As BExDataProvider

        Try

            Me.ParentForm.Cursor = Cursors.WaitCursor

            xDataProvider = BexCreateDataprovider.CreateNewDataProvider(Me, Me.pApplication, Me.drdnDataProviderName.Text, Me.pQueryDescription)

            ' A Nothing result means no provider was created, and the list and selection stay
            ' untouched.
            If Not xDataProvider Is Nothing Then

                Me.SetDataProviderName = xDataProvider.Name

                'Fill drdnDataProviderName
                Me.drdnDataProviderName.Items.Clear()
                ' The list is rebuilt after the setter so it includes the new provider, with the
                ' trailing empty entry kept for deselection, before the new name is selected.
                For Each xDpItem As BExDataProvider In Me.pApplication.DataProviders
                    Me.drdnDataProviderName.Items.Add(xDpItem.Name)
                Next
                Me.drdnDataProviderName.Items.Add("")

                Me.drdnDataProviderName.SelectedItem = Me.DataProviderName
            End If
        Catch ex As BExApplication.BExConnectionLostException
            ' The form is hidden and closed before the server error box is shown.
            Me.ParentForm.Hide()
            Me.ParentForm.Close()
            BExTools.ShowServerErrorBox(ex)
        Catch ex As Exception

            Throw New Exception("CriticalProgramError", ex)
        Finally
            Me.ParentForm.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub ProcessDeleteDataprovider()
        ' An empty name means nothing is selected, so only an information box appears and nothing
        ' changes.
        If Not (Me.DataProviderName = "") Then
            Me.pApplication.DataProviders.Remove(DataProviderName)

            ' A fresh description object replaces the deleted provider's, so later dialogs do not
            ' start from its query.
            Me.pQueryDescription = New OSObjectInformation
            ' Passing Nothing makes the name "" and disables the Change and Delete buttons.
            Me.SetDataProviderName = Nothing
            ' Refills the dropdown without the removed provider; the default "" name leaves
            ' nothing selected.
            Me.SetDataProviders(Me.pApplication)

            Me.pApplication.FrontendUpdate(False, True, Nothing)

            ' Raised only after the collection, the selection and the frontend have all been
            ' updated.
            RaiseEvent DataProviderChanged()
        Else
            MsgBox(BExAddInTexts.DataProviderDoesNotExist(""), MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
        End If
    End Sub

    Private Sub SetDataProviderProperties(ByVal iApplication As BExExcelApplication, Optional ByVal iDataProviderName As String = "")
        Dim xDataProvider As BExDataProvider = Nothing

        ' Nothing and "" both leave xDataProvider as Nothing, so the fields below are cleared.
        If Not (iDataProviderName Is Nothing) And Not (iDataProviderName = "") Then
            xDataProvider = iApplication.DataProviders.Item(iDataProviderName)
        End If
        ' When no provider matches, the existing object's fields are cleared in place rather than
        ' replaced, keeping its ObjType.
        If xDataProvider Is Nothing Then
            Me.pQueryDescription.ObjTechName = ""
            Me.pQueryDescription.ObjText = ""
            Me.pQueryDescription.AttributeKey = ""
            Me.pQueryDescription.AttributeText = ""
        Else
            Me.pQueryDescription = xDataProvider.QueryDescription
        End If

    End Sub

    ''' <summary>
    ''' Load all created Data Providers to the Data Provider Selection as items. Set last selected 
    ''' Data provider as initial position. If no provider was selected yet set on first list pos.
    ''' </summary>
    Private Sub SetDataProviders(ByVal iApplication As BExExcelApplication, Optional ByVal iDataProviderName As String = "")

        ' Cleared before rebuilding so stale text does not survive when the new name is not in the
        ' list.
        Me.drdnDataProviderName.Text = ""
        Me.drdnDataProviderName.Items.Clear()

        'Dataprovider in das Prompt "Dataprovider:" einfügen
        For Each xDataprovider As BExDataProvider In iApplication.DataProviders
            Me.drdnDataProviderName.Items.Add(xDataprovider.Name)
        Next

        ' The trailing empty entry lets the user pick "no provider", which the setter turns into
        ' disabled buttons.
        Me.drdnDataProviderName.Items.Add("")
        Me.SetDataProviderName = iDataProviderName

    End Sub

#End Region

#Region "Control-Ereignisbehandler"

    Private Sub btnDataProviderChange_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDataProviderChange.Click
        Me.ProcessChangeDataProvider()
    End Sub

    Private Sub btnDataProviderChange_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDataProviderChange.MouseHover
        Me.ttpBExDisplayDataProvider.SetToolTip(Me.btnDataProviderChange, BExAddInTexts.ChangeDataProvider)
    End Sub

    Private Sub btnDataProviderCreate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDataProviderCreate.Click
        Me.ProcessCreateDataprovider()
    End Sub

    Private Sub btnDataProviderCreate_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDataProviderCreate.MouseHover
        Me.ttpBExDisplayDataProvider.SetToolTip(Me.btnDataProviderCreate, BExAddInTexts.CreateDataProvider)
    End Sub

    Private Sub btnDataProviderDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDataProviderDelete.Click
        Me.ProcessDeleteDataprovider()
    End Sub

    Private Sub btnDataProviderDelete_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDataProviderDelete.MouseHover
        Me.ttpBExDisplayDataProvider.SetToolTip(Me.btnDataProviderDelete, BExAddInTexts.DeleteDataProvider)
    End Sub

    Private Sub drdnDataProviderName_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnDataProviderName.MouseHover
        If Me.drdnDataProviderName.Text IsNot Nothing Then
            Me.ttpBExDisplayDataProvider.SetToolTip(Me.drdnDataProviderName, Me.drdnDataProviderName.Text)
        End If
    End Sub

    Private Sub drdnDataProviderName_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnDataProviderName.SelectedValueChanged
        Me.SetDataProviderName = Me.drdnDataProviderName.Text

        Dim xDataProvider As BExDataProvider = Nothing

        ' The provider is looked up only while the dropdown is visible; otherwise both buttons end
        ' up disabled.
        If Me.drdnDataProviderName.Visible Then
            xDataProvider = pApplication.DataProviders.Item(Me.pDataProviderName)
        End If

        If Not xDataProvider Is Nothing Then
            Me.btnDataProviderDelete.Enabled = True
            ' Repeats the setter's enabling rule on a fresh lookup, so the outcome depends on the
            ' dropdown's visibility as well as on the name.
            If BExUtil.isActiveANA_DESIGNMODE_OPT Then
                Me.btnDataProviderChange.Enabled = True
            Else
                If xDataProvider.Online = True Then
                    Me.btnDataProviderChange.Enabled = True
                Else
                    Me.btnDataProviderChange.Enabled = False
                End If
            End If

        Else
            Me.btnDataProviderDelete.Enabled = False
            Me.btnDataProviderChange.Enabled = False
        End If

        ' Raised on each selection change, including a change to the empty entry.
        RaiseEvent DataProviderChanged()
    End Sub

#End Region

    Private Sub pcbChangeDataProvider_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pcbChangeDataProvider.MouseUp
        ' The picture boxes mirror the buttons, but act only on a left-button release.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.ProcessChangeDataProvider()
        End If
    End Sub

    Private Sub pcbCreateDataprovider_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pcbCreateDataprovider.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.ProcessCreateDataprovider()
        End If

    End Sub

    Private Sub pcbDeleteDataprovider_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pcbDeleteDataprovider.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.ProcessDeleteDataprovider()
        End If
    End Sub

End Class
