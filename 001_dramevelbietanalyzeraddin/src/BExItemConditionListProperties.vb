' Edits the settings of one condition-list Excel item in a dialog. The constructor reads the
' item's current settings into the data-provider display, the range display, the name box and the
' autofit box. On OK, the handler gathers those controls into a SET_PROPERTIES parameter set. If
' the chosen range is already taken, it shows a message and keeps the dialog open. Otherwise it
' hands the set to the item's Application and hides the dialog. The range display's RangeEntered
' event turns the OK button on and off.
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.Communication

Friend Class BExItemConditionListProperties
    Inherits System.Windows.Forms.Form

#Region "Construction"
  Private Sub New()
    MyBase.New()
    InitializeComponent()
    ' Init runs after InitializeComponent because it sets texts and help on controls created
    ' there.
    Init()
  End Sub
  Friend Sub New(ByVal iItem As BExExcelItem)
    ' Chains to the private constructor first so the controls exist before SetProperties fills
    ' them.
    Me.New()
    pItem = iItem
    SetProperties(iItem)
  End Sub
  Private pItem As BExExcelItem
#End Region

#Region "General GUI Properties Methodes"
  ' Ermittelt die neuen Eigenschaften
  Private Sub GetProperties(ByVal iParameter As BExParameter)
    pDataProviderDisplay.GetProperties(iParameter)
    pRangeDisplay.GetProperties(iParameter)
    iParameter.Add("ITEM_NAME", 0, tbxItemName.Text)
    ' Autofit is stored as "X" when checked and as an empty string otherwise, which matches the
    ' check in SetProperties.
    iParameter.Add("AUTOFIT", CStr(IIf(cbxAutoFit.Checked, "X", "")))
  End Sub

  ' Setzt die alten Eigenschaften auf der GUI
  Private Sub SetProperties(ByVal iItem As BExExcelItem)
    pItem = iItem
    ' Gets the item's current settings as a parameter set, so the controls read the same keys that
    ' GetProperties writes.
    Dim lParameter As BExParameter = BExExcelItem.CopyTo(iItem.Serialize())
    pDataProviderDisplay.SetProperties(iItem.Application, lParameter.Item("DATA_PROVIDER", 0))
    pRangeDisplay.SetProperties(iItem, lParameter)
    tbxItemName.Text = lParameter.Item("ITEM_NAME", 0)
    ' Any non-empty AUTOFIT value, such as "X", checks the box.
    If lParameter.Item("AUTOFIT", 0) = "" Then
      cbxAutoFit.Checked = False
    Else
      cbxAutoFit.Checked = True
    End If
  End Sub

#End Region

#Region "Initialization and Configuration"
  ' Initialisiert die Komponente
  Private Sub Init()
    InitAccessibility()
    InitHelpInfo()
    InitIcons()
    InitTexts()
  End Sub

  ' Initialisiert die Bedienungshilfen
  Private Sub InitAccessibility()
  End Sub

  ' Initialisiert die Hilfe
  Private Sub InitHelpInfo()
    ' Help is only wired up while connected; otherwise the help provider stays unset.
    If Communication.CommunicationFactory.Connected Then
      hlpCondition.HelpNamespace = Communication.BExURLServices.GetDocuUrl(Communication.BExURLServices.BExTopic.General, "", Nothing)
      hlpCondition.SetHelpNavigator(Me, HelpNavigator.Index)
    End If
  End Sub

  ' Initialisiert die Bilder
  Private Sub InitIcons()
    Dim lResource As New System.Resources.ResourceManager(GetType(BExItemExceptionListProperties))
    Me.Icon = CType(lResource.GetObject("$this.Icon"), System.Drawing.Icon)
  End Sub

  ' Initialisiert die Texte
  Private Sub InitTexts()
    Me.Text = BExAddInTexts.ConditionListProperties
    Me.lblItemName.Text = BExAddInTexts.ConditionListName
    Me.btnCancel.Text = BExAddInTexts.Cancel
    Me.btnOkay.Text = BExAddInTexts.Ok
    Me.cbxAutoFit.Text = BExAddInTexts.AutoFit
  End Sub

#End Region

#Region "Funktionen"
  ' Tests , ob das Range in einem Textitem bereits mit einem anderen Item besetzt ist
  Private Function IsAddressOccupied(ByVal iParameter As BExParameter) As Boolean
    Dim strArr As Object
    ' Relies on GetProperties having already added RANGE through pRangeDisplay.
    strArr = BExRange.GetRange(pItem.WorkbookName, pItem.WorksheetName, iParameter.Item("RANGE", 0))
    Return pItem.Application(strArr, pItem)
  End Function

#End Region

#Region "Ereignisordner"
  ' Setzt die Daten aus dem GUI zurück in die BExExcelItems
  Private Sub btnOkay_Click(ByVal iSender As Object, ByVal iEventArgs As EventArgs) Handles btnOkay.Click
    Dim lParameter As New BExParameter
    ' CMD is added before the gathered properties, so it leads the parameter set.
    lParameter.Add("CMD", 0, "SET_PROPERTIES")
    GetProperties(lParameter)
    ' On a clash the dialog stays open and nothing is processed, so the user can pick another
    ' cell.
    If (IsAddressOccupied(lParameter)) Then
      MsgBox(BExAddInTexts.TheCellIsAlreadyOccupiedByAnItemChooseADifferentCell, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
    Else
      pItem.Application.Process(lParameter)
      Me.Hide()
    End If
  End Sub

  ' Invokiert das Dialogfenster WBProperties
  Private Sub cmdInvokeWBProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      Dim wbProperties As New BExWBProperties(pItem.Application)
      wbProperties.Show()
    Catch lEx As Exception
      Throw New Exception("CriticalProgramError", lEx)
    End Try
  End Sub


  Private Sub pRangeDisplay_RangeEntered(ByVal iCorrect As Boolean) Handles pRangeDisplay.RangeEntered
    ' OK is usable only while the range display reports a correct range.
    btnOkay.Enabled = iCorrect
  End Sub

  Private Sub tbxItemName_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxItemName.MouseHover
    ' The tooltip shows the full name, which helps when the text is wider than the box.
    ttpConditionListProperty.SetToolTip(Me.tbxItemName, tbxItemName.Text)
  End Sub

#End Region

End Class
