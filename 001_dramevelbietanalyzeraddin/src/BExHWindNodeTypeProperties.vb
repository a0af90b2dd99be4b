Option Strict Off
Option Explicit On

Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.Communication

''' <summary>
''' Edits one node type's text length and presentation, writing the choices straight into the data
''' row passed in; Cancel writes nothing.
''' </summary>
Friend NotInheritable Class BExHWindNodeTypeProperties
    Inherits System.Windows.Forms.Form

    Private Const cColumnName As String = "Name"
    Private Const cColumnText As String = "Text"
    Private pDataRow As DataRow
    Private pNodeType As BExNodeType

    ''' <summary>
    ''' Private so the dialog can only be built with a node type and row to edit.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Initialisierung
        Init()
    End Sub
    ''' <summary>
    ''' The row is kept and changed in place on OK, so the caller sees the result in its own table.
    ''' </summary>
    Public Sub New(ByVal iNodeType As BExNodeType, ByVal iDataRow As DataRow)
        ' Runs InitializeComponent and Init first, because SetProperties needs the controls to
        ' exist.
        Me.New()

        'Properties anzeigen
        Me.SetProperties(iNodeType, iDataRow)
    End Sub


#Region "Init - Funktionen"
    Private Sub SetProperties(ByVal iNodeType As BExNodeType, ByVal iDataRow As DataRow)
        Me.pNodeType = iNodeType
        Me.pDataRow = iDataRow

        ' Shows the row's Text column, not a Name column.
        Me.tbxName.Text = Me.pDataRow.Item(Me.cColumnText).ToString


        'TextTypes associieren
        Me.SetTextTypes(iNodeType, iDataRow)

        'Präsentation associieren
        Me.SetPresentation(iNodeType, iDataRow)
    End Sub

    'Initialisierungsroutine für den Dialog
    Private Sub Init()
        'IDs setzen
        Me.InitAccessibility()

        'Onlinehilfe aktivieren
        Me.InitHelpInfo()

        'lokalisierte Texte eintragen
        Me.InitTexts()
    End Sub

    Private Sub InitAccessibility()
        Me.tbxName.AccessibleName = BExAddInTexts.Name
        Me.drdnText.AccessibleName = BExAddInTexts.Text
        Me.drdnPresentation.AccessibleName = BExAddInTexts.Presentation
    End Sub

    Private Sub InitHelpInfo()
        ' Help is set up only with a connection, since the help URL comes from the URL services.
        If Communication.CommunicationFactory.Connected Then
            Me.hlpAttribute.HelpNamespace = Communication.BExURLServices.GetDocuUrl(Communication.BExURLServices.BExTopic.FEHTO, "", Nothing)
            Me.hlpAttribute.SetHelpNavigator(Me, HelpNavigator.Index)
        End If
    End Sub

    Private Sub InitTexts()
        Me.Text = BExAddInTexts.Properties
        Me.lblName.Text = BExAddInTexts.Name
        Me.lblText.Text = BExAddInTexts.Text
        Me.lblPresentation.Text = BExAddInTexts.Presentation
    End Sub
#End Region

#Region "Datenzuordnung"
    Private Sub SetPresentation(ByVal iNodeType As BExNodeType, ByVal iDataRow As DataRow)
        'Drd für die Darstellung den Attributs
        Dim lPresentation As New DataTable

        ' Typing the column as the enum makes SelectedValue hand back an enum value that can go
        ' straight into the row.
        lPresentation.Columns.Add(Me.cColumnName).DataType = GetType(BExAttribute.BExPresentation)
        lPresentation.Columns.Add(Me.cColumnText).DataType = GetType(String)

        'DataTable dem Table associieren
        Dim lPresentationRow As DataRow = Nothing

        lPresentationRow = lPresentation.NewRow

        'Key & Text setzen
        lPresentationRow(Me.cColumnName) = BExAttribute.BExPresentation.Key
        lPresentationRow(Me.cColumnText) = BExAddInTexts.Key

        'Zeile dem TextType hinzufügen
        lPresentation.Rows.Add(lPresentationRow)

        ' Key is always offered; every option that shows text needs SupportsText.
        If iNodeType.SupportsText Then
            'Text
            lPresentationRow = lPresentation.NewRow

            'Key & Text setzen
            lPresentationRow(Me.cColumnName) = BExAttribute.BExPresentation.Text
            lPresentationRow(Me.cColumnText) = BExAddInTexts.Text

            'Zeile dem TextType hinzufügen
            lPresentation.Rows.Add(lPresentationRow)

            'Key & Text
            lPresentationRow = lPresentation.NewRow

            'Key & Text setzen
            lPresentationRow(Me.cColumnName) = BExAttribute.BExPresentation.Key_And_Text
            lPresentationRow(Me.cColumnText) = BExAddInTexts.KeyAndText

            'Zeile dem TextType hinzufügen
            lPresentation.Rows.Add(lPresentationRow)


            'Text & Key
            lPresentationRow = lPresentation.NewRow

            'Key & Text setzen
            lPresentationRow(Me.cColumnName) = BExAttribute.BExPresentation.Text_And_Key
            lPresentationRow(Me.cColumnText) = BExAddInTexts.TextAndKey

            'Zeile dem TextType hinzufügen
            lPresentation.Rows.Add(lPresentationRow)
        End If

        ' Binding replaces the designer's fixed item list.
        Me.drdnPresentation.DataSource = lPresentation
        Me.drdnPresentation.ValueMember = Me.cColumnName
        Me.drdnPresentation.DisplayMember = Me.cColumnText

        ' Without text support only the Key entry exists, so a stored text presentation finds no
        ' matching entry here. An enum column keeps its values as Integer under Mono, so the value is
        ' looked up as one.
        Me.drdnPresentation.SelectedValue = CInt(iDataRow.Item("Presentation"))
    End Sub

    'Textarten dem DataRow des Nodes zuordnen
    Private Sub SetTextTypes(ByVal iNodeType As BExNodeType, ByVal iDataRow As DataRow)
        'DataTables definieren
        Dim lTextType As New DataTable

        'Spalten deklarieren
        lTextType.Columns.Add(Me.cColumnName).DataType = GetType(BExDimension.BExDimensionTextType)
        lTextType.Columns.Add(Me.cColumnText).DataType = GetType(String)

        'Textauswahl sperren
        If Not iNodeType.SupportsText Then
            ' A disabled list is never written back on OK, so the row keeps its TextType.
            Me.drdnText.Enabled = False
        End If

        'DataTable dem Table associieren
        Dim lTextTypeRow As DataRow = Nothing

        ' Each length is checked on its own, so a node type without SupportsText may still fill
        ' the list, but it stays disabled.
        If iNodeType.SupportsText Then
            'Default
            lTextTypeRow = lTextType.NewRow

            'Key & Text setzen
            lTextTypeRow(Me.cColumnName) = BExDimension.BExDimensionTextType.Default_Text
            lTextTypeRow(Me.cColumnText) = BExAddInTexts.Default

            'Zeile dem TextType hinzufügen
            lTextType.Rows.Add(lTextTypeRow)
        End If

        If iNodeType.SupportsShortText Then
            'Kurztext
            lTextTypeRow = lTextType.NewRow

            'Key & Text setzen
            lTextTypeRow(Me.cColumnName) = BExDimension.BExDimensionTextType.Short_Text
            lTextTypeRow(Me.cColumnText) = BExAddInTexts.ShortText

            'Zeile dem TextType hinzufügen
            lTextType.Rows.Add(lTextTypeRow)
        End If


        If iNodeType.SupportsMiddleText Then
            'Mitteltext
            lTextTypeRow = lTextType.NewRow

            'Key & Text setzen
            lTextTypeRow(Me.cColumnName) = BExDimension.BExDimensionTextType.Medium_Text
            lTextTypeRow(Me.cColumnText) = BExAddInTexts.MiddleText

            'Zeile dem TextType hinzufügen
            lTextType.Rows.Add(lTextTypeRow)
        End If


        If iNodeType.SupportsLongText Then
            'Langtext
            lTextTypeRow = lTextType.NewRow

            'Key & Text setzen
            lTextTypeRow(Me.cColumnName) = BExDimension.BExDimensionTextType.Long_Text
            lTextTypeRow(Me.cColumnText) = BExAddInTexts.LongText

            'Zeile dem TextType hinzufügen
            lTextType.Rows.Add(lTextTypeRow)
        End If


        'Drd für die TextTypen zuweisen
        Me.drdnText.DataSource = lTextType
        Me.drdnText.ValueMember = Me.cColumnName
        Me.drdnText.DisplayMember = Me.cColumnText

        ' The stored value must equal one of the enum values added above to be selected.
        Me.drdnText.SelectedValue = iDataRow.Item("TextType")
    End Sub
#End Region

    Private Sub btnOkay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOkay.Click
        If Me.drdnPresentation.SelectedValue IsNot Nothing Then
            Me.pDataRow.Item("Presentation") = Me.drdnPresentation.SelectedValue
        End If

        ' Matches the disabling in SetTextTypes, so an unsupported text type is never saved.
        If Me.drdnText.Enabled Then
            Me.pDataRow.Item("TextType") = Me.drdnText.SelectedValue
        End If

        ' Hide does not dispose the form.
        Me.Hide()
    End Sub

End Class
