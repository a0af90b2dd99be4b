' Declares the field layout of a Windows Forms dialog class: its controls, three column-name
' constants and private state fields. The Imports makes the analyzer API namespace available,
' though the data provider field below still spells out its full namespace. The control fields are
' Friend and WithEvents, so code anywhere in the assembly can reach them and handlers can attach
' through Handles clauses. Nothing here runs on its own; each non-constant field holds its type's
' default until assigned.
Imports dramevel.bi.et.analyzer.api

Partial Friend NotInheritable Class BExHWindQueryProperties
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these controls are declared WithEvents, assigning a different control instance to
    ''' one of them moves any Handles-bound handlers onto that new instance, so replacing a control
    ''' object carries its event wiring with it.
    ''' </summary>
    Friend WithEvents lblZeroSuppressionApplyTo As System.Windows.Forms.Label
    Friend WithEvents ttpLocalQueryProp As System.Windows.Forms.ToolTip
    Friend WithEvents hlpQueryProperties As System.Windows.Forms.HelpProvider
    Friend WithEvents ctmNavigation As System.Windows.Forms.ContextMenu
    Friend WithEvents lbxExceptions As System.Windows.Forms.ListBox
    Friend WithEvents lbxConditions As System.Windows.Forms.ListBox
    Friend WithEvents lblNavigationStateSlicer As System.Windows.Forms.Label
    Friend WithEvents lbxNavigationStateSlicer As System.Windows.Forms.ListBox
    Friend WithEvents lblNavigationStateRows As System.Windows.Forms.Label
    Friend WithEvents lbxNavigationStateRows As System.Windows.Forms.ListBox
    Friend WithEvents lblNavigationStateColumns As System.Windows.Forms.Label
    Friend WithEvents lbxNavigationStateColumns As System.Windows.Forms.ListBox
    Friend WithEvents lblNavigationStateReorderColumns As System.Windows.Forms.Label
    Friend WithEvents lblNavigationStateReorderRows As System.Windows.Forms.Label
    Friend WithEvents lblNavigationStateReorderSlicer As System.Windows.Forms.Label
    Friend WithEvents btnNavigationStateMoveUpTotalColumns As System.Windows.Forms.Button
    Friend WithEvents btnNavigationStateMoveDownTotalColumns As System.Windows.Forms.Button
    Friend WithEvents btnNavigationStateMoveUpTotalRows As System.Windows.Forms.Button
    Friend WithEvents btnNavigationStateMoveDownTotalRows As System.Windows.Forms.Button
    Friend WithEvents btnNavigationStateMoveDownTotalSlicer As System.Windows.Forms.Button
    Friend WithEvents btnNavigationStateMoveUpTotalSlicer As System.Windows.Forms.Button
    Friend WithEvents tabCurrencyConversion As System.Windows.Forms.TabPage
    Friend WithEvents tabZeroSuppression As System.Windows.Forms.TabPage
    Friend WithEvents tabConditions As System.Windows.Forms.TabPage
    Friend WithEvents tabExceptions As System.Windows.Forms.TabPage
    Friend WithEvents drdnPresentationResultPositionColumns As System.Windows.Forms.ComboBox
    Friend WithEvents lblPresentationResultPositionColumns As System.Windows.Forms.Label
    Friend WithEvents cbxDisplayAllowInput As System.Windows.Forms.CheckBox
    Friend WithEvents rdbCurrConvConvertToCurrency As System.Windows.Forms.RadioButton
    Friend WithEvents rdbCurrConvShowOriginalCurrency As System.Windows.Forms.RadioButton
    Friend WithEvents cbxCurrConvConsiderQueryDefintion As System.Windows.Forms.CheckBox
    Friend WithEvents drdnCurrConvTranslations As System.Windows.Forms.ComboBox
    Friend WithEvents lblCurrConvTranslations As System.Windows.Forms.Label
    Friend WithEvents drdnCurrConvCurrencies As System.Windows.Forms.ComboBox
    Friend WithEvents rdbCurrConvConvertAsDefinedInQD As System.Windows.Forms.RadioButton
    Friend WithEvents cbxZeroSuppressionApplyToStructure2 As System.Windows.Forms.CheckBox
    Friend WithEvents cbxZeroSuppressionApplyToStructure1 As System.Windows.Forms.CheckBox
    Friend WithEvents drdnZeroSuppressionApplyTo As System.Windows.Forms.ComboBox
    Friend WithEvents lblZeroSuppression As System.Windows.Forms.Label
    Friend WithEvents drdnZeroSuppression As System.Windows.Forms.ComboBox
    Friend WithEvents grbDataFormattingPresentTheDataIn As System.Windows.Forms.GroupBox

    ''' <summary>
    ''' Fixed column-name strings, private to this class; holding them as constants lets every
    ''' lookup by column name share one exact spelling.
    ''' </summary>
    Private Const cColumnKey As String = "Key"
    Private Const cColumnText As String = "Text"
    Private Const cColumnDimension As String = "Dimension"

    ''' <summary>
    ''' WithEvents on this private field lets the class handle the provider's events through Handles
    ''' clauses; the handlers follow whatever object is assigned here and detach when it is set to
    ''' Nothing.
    ''' </summary>
    Private WithEvents pDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider
    ''' <summary>
    ''' These Boolean flags start as False until code sets them.
    ''' </summary>
    Private pDragStart As Boolean
    Private pNoNewThread As Boolean
    ''' <summary>
    ''' Typed as this same form class, so it can refer to this or another instance of the form; it
    ''' stays Nothing until assigned.
    ''' </summary>
    Private pMe As BExHWindQueryProperties
    Private pUpdate As Boolean

    Private pSelectedDataFormatingRow As SelectedDataFormatingRow
    Private pSelectedDataFormatingColumn As SelectedDataFormatingColumn

End Class
