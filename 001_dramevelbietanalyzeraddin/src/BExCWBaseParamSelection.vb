''' <summary>
''' Base of the command wizard's parameter controls: each offers a key (the parameter's name) and
''' the value the user picked, and may react when the parameter it depends on changes.
''' </summary>
Public MustInherit Class BExCWBaseParamSelection
    Inherits System.Windows.Forms.UserControl

    Friend pItemParam As BExCWItemParam

    Friend MustOverride Property SelectedKey() As String
    Friend MustOverride Property SelectedValue() As String
    Friend MustOverride Property ItemParam() As BExCWItemParam
    Friend MustOverride Sub HandleSelectionChanged(ByVal iSender As BExCWBaseParamSelection)

End Class
