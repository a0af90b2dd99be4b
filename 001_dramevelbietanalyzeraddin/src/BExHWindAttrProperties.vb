' Lets the user edit how one attribute is shown, working directly on a DataRow that belongs to the
' caller. The public constructor first runs the designer constructor so the controls exist. It
' then calls SetProperties, which stores the attribute and row, shows the row's Text value in the
' name box, and fills the text-type and presentation drop-downs from small DataTables built from
' what the attribute supports. On OK the chosen values are written back into the same row and the
' form is hidden. The caller therefore sees the edits in its own row without any value being
' returned.
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.Communication

Friend NotInheritable Class BExHWindAttrProperties

    Private Const cColumnName As String = "Name"

    Private Const cColumnText As String = "Text"

    Private pAttribute As BExAttribute
    ''' <summary>
    ''' This is the caller's own row, not a copy, and btnOkay_Click writes the user's choices
    ''' straight into it.
    ''' </summary>
    Private pDataRow As DataRow

#Region " Windows Form Designer generierter Code "
    Private Sub New()
        MyBase.New()

        'Diese Methode ist für den Windows Form-Designer erforderlich.
        'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
        'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        InitializeComponent()

    End Sub
#End Region

    Public Sub New(ByVal iAttribute As BExAttribute, ByVal iDataRow As DataRow)
        ' The designer constructor has to run first, because SetProperties writes to controls that
        ' InitializeComponent creates.
        Me.New()
        Me.SetProperties(iAttribute, iDataRow)
    End Sub

    Private Sub SetProperties(ByVal iAttribute As BExAttribute, ByVal iDataRow As DataRow)

        pDataRow = iDataRow
        pAttribute = iAttribute

        Me.Text = BExAddInTexts.PropertiesForAttribute(pAttribute.Text)
        tbxName.Text = pDataRow.Item(cColumnText).ToString
        SetTextTypes(pAttribute, pDataRow)
        SetPresentation(pAttribute, pDataRow)
    End Sub

    Private Sub Init()
        InitHelpInfo()
        InitTexts()
        InitAccessibility()
    End Sub

    Private Sub InitHelpInfo()
        If CommunicationFactory.Connected Then
            hlpAttribute.HelpNamespace = BExURLServices.GetDocuUrl(BExURLServices.BExTopic.windattributdefinieren, "", Nothing)
            hlpAttribute.SetHelpNavigator(Me, HelpNavigator.Index)
        End If
    End Sub

    Private Sub InitTexts()
        lblName.Text = BExAddInTexts.Name
        lblPresentation.Text = BExAddInTexts.Presentation
        lblText.Text = BExAddInTexts.Text
    End Sub

    Private Sub InitAccessibility()
        tbxName.AccessibleName = BExAddInTexts.Name
        drdnPresentation.AccessibleName = BExAddInTexts.Presentation
        drdnText.AccessibleName = BExAddInTexts.Text
    End Sub

    Private Sub SetPresentation(ByVal iAttribute As BExAttribute, ByVal iDataRow As DataRow)
        Dim dTable As DataTable = New DataTable
        ' Without an explicit type, a new DataColumn holds strings, so the enum type keeps the
        ' stored values and the ones later written back to the row as enum values.
        dTable.Columns.Add(cColumnName).DataType = GetType(BExAttribute.BExPresentation)
        dTable.Columns.Add(cColumnText).DataType = GetType(String)

        Dim rowTmp As DataRow = Nothing

        ' Key is always offered, so the list is never empty.
        rowTmp = dTable.NewRow()
        rowTmp.Item(cColumnName) = BExAttribute.BExPresentation.Key
        rowTmp.Item(cColumnText) = BExAddInTexts.Key
        dTable.Rows.Add(rowTmp)


        ' The three text-based presentations are added only when the attribute has text. An
        ' attribute without text gets a single row, Key.
        If iAttribute.SupportsText Then
            rowTmp = dTable.NewRow()
            rowTmp.Item(cColumnName) = BExAttribute.BExPresentation.Text
            rowTmp.Item(cColumnText) = BExAddInTexts.Text
            dTable.Rows.Add(rowTmp)

            rowTmp = dTable.NewRow()
            rowTmp.Item(cColumnName) = BExAttribute.BExPresentation.KeyAndText
            rowTmp.Item(cColumnText) = BExAddInTexts.KeyAndText
            dTable.Rows.Add(rowTmp)

            rowTmp = dTable.NewRow()
            rowTmp.Item(cColumnName) = BExAttribute.BExPresentation.TextAndKey
            rowTmp.Item(cColumnText) = BExAddInTexts.TextAndKey
            dTable.Rows.Add(rowTmp)

        End If

        drdnPresentation.DataSource = dTable
        drdnPresentation.ValueMember = cColumnName
        drdnPresentation.DisplayMember = cColumnText
        drdnPresentation.SelectedValue = iDataRow.Item("Presentation")
    End Sub

    ''' <summary>
    ''' Builds the text-type choices, one row for each variant the attribute supports, in the order
    ''' Default, Short, Middle, Long. For example, an attribute that supports text and short text
    ''' only gets the rows Default and Short.
    ''' </summary>
    Private Sub SetTextTypes(ByVal iAttribute As BExAttribute, ByVal iDataRow As DataRow)
        Dim dTable As DataTable = New DataTable
        dTable.Columns.Add(cColumnName).DataType = GetType(BExDimension.BExDimensionTextType)
        dTable.Columns.Add(cColumnText).DataType = GetType(String)

        ' A disabled drop-down is the signal btnOkay_Click uses to leave the row's TextType
        ' untouched.
        If (Not (iAttribute.SupportsText)) Then
            drdnText.Enabled = False
        End If

        Dim rowTmp As DataRow = Nothing

        If iAttribute.SupportsText Then
            rowTmp = dTable.NewRow()
            rowTmp.Item(cColumnName) = BExDimension.BExDimensionTextType.Default
            rowTmp.Item(cColumnText) = BExAddInTexts.Default
            dTable.Rows.Add(rowTmp)
        End If

        If iAttribute.SupportsShortText Then
            rowTmp = dTable.NewRow()
            rowTmp.Item(cColumnName) = BExDimension.BExDimensionTextType.Short
            rowTmp.Item(cColumnText) = BExAddInTexts.ShortText
            dTable.Rows.Add(rowTmp)
        End If

        If iAttribute.SupportsMiddleText Then
            rowTmp = dTable.NewRow()
            rowTmp.Item(cColumnName) = BExDimension.BExDimensionTextType.Middle
            rowTmp.Item(cColumnText) = BExAddInTexts.MiddleText
            dTable.Rows.Add(rowTmp)
        End If

        If iAttribute.SupportsLongText Then
            rowTmp = dTable.NewRow()
            rowTmp.Item(cColumnName) = BExDimension.BExDimensionTextType.Long
            rowTmp.Item(cColumnText) = BExAddInTexts.LongText
            dTable.Rows.Add(rowTmp)
        End If

        drdnText.DataSource = dTable
        drdnText.ValueMember = cColumnName
        drdnText.DisplayMember = cColumnText

        ' The current TextType stored in the row selects the matching entry by its enum value.
        drdnText.SelectedValue = iDataRow.Item("TextType")
    End Sub

    Private Sub btnOkay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOkay.Click
        ' If nothing is selected, the row keeps its previous presentation.
        If drdnPresentation.SelectedValue IsNot Nothing Then
            pDataRow.Item("Presentation") = drdnPresentation.SelectedValue
        End If
        If (drdnText.Enabled) Then
            pDataRow.Item("TextType") = drdnText.SelectedValue
        End If
        ' The form is hidden, not closed, so the caller can still use the form object after OK.
        Me.Hide()
    End Sub

End Class
