' Declares the controls of a Windows Forms dialog for query settings (data formatting,
' presentation, display options, and owner and change details), plus an OK button; every field is
' WithEvents, so methods can handle its events through Handles clauses.
Partial Friend NotInheritable Class BExHWindQueryProperties
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"
    ''' <summary>
    ''' Because these fields are WithEvents, assigning a different control instance detaches
    ''' Handles-based handlers from the old control and attaches them to the new one.
    ''' </summary>
    Private WithEvents drdnDataFormattingUniversalHierarchyColumns As System.Windows.Forms.ComboBox
    Private WithEvents cbxDataFormattingUniversalHierarchyRows As System.Windows.Forms.CheckBox
    Private WithEvents cbxDataFormattingUniversalHierarchyColumns As System.Windows.Forms.CheckBox
    Private WithEvents rdbDataFormattingOlapView As System.Windows.Forms.RadioButton
    Private WithEvents rdbDataFormattingTabularView As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Paired with lblPresentationShowZerosAs; the two names differ by one letter, so search both
    ''' spellings when renaming.
    ''' </summary>
    Private WithEvents tbxPresentationShowZeroAs As System.Windows.Forms.TextBox
    Private WithEvents drdnPresentationDisplayOfSigns As System.Windows.Forms.ComboBox
    Private WithEvents drdnPresentationResultPositionRows As System.Windows.Forms.ComboBox
    Private WithEvents lblPresentationDisplayOfZeros As System.Windows.Forms.Label
    Private WithEvents lblPresentationShowZerosAs As System.Windows.Forms.Label
    Private WithEvents lblPresentationDisplayOfSigns As System.Windows.Forms.Label
    Private WithEvents lblPresentationResultPositionRows As System.Windows.Forms.Label
    Private WithEvents drdnPresentationDisplayOfZeros As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Each of these five check boxes is an independent on/off display option, not one of a set of
    ''' exclusive choices.
    ''' </summary>
    Private WithEvents cbxDisplayDocumentsOnMasterData As System.Windows.Forms.CheckBox
    Private WithEvents cbxDisplaySuppressRepeatedKeyValues As System.Windows.Forms.CheckBox
    Private WithEvents cbxDisplayScalingFactors As System.Windows.Forms.CheckBox
    Private WithEvents cbxDisplayDocumentsOnMetaData As System.Windows.Forms.CheckBox
    Private WithEvents cbxDisplayDocumentsOnData As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Each of these three text boxes is captioned by the lblProperties label with the matching
    ''' suffix.
    ''' </summary>
    Private WithEvents tbxPropertiesLastChangedBy As Windows.Forms.TextBox
    Private WithEvents tbxPropertiesChangedAt As Windows.Forms.TextBox
    Private WithEvents tbxPropertiesOwner As Windows.Forms.TextBox
    Private WithEvents lblPropertiesChangedAt As Windows.Forms.Label
    Private WithEvents lblPropertiesLastChangedBy As Windows.Forms.Label
    Private WithEvents lblPropertiesOwner As Windows.Forms.Label
    Private WithEvents btnOkay As System.Windows.Forms.Button
#End Region
End Class
