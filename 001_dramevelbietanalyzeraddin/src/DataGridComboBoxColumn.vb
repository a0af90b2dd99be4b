Friend NotInheritable Class DataGridComboBoxColumn
    Inherits System.Windows.Forms.ComboBox

    Public isInEditOrNavigateMode As Boolean
    Public Sub New()
        ' Every new instance starts with this flag True. It is a public field, so any holder of
        ' the box may change it.
        Me.isInEditOrNavigateMode = True
    End Sub
    Protected Overrides Sub RefreshItem(ByVal iIndex As Integer)
        MyBase.RefreshItem(iIndex)
    End Sub
    'The setter for Items property is protected(overriden from ListControl which is the base class for 
    'this ComboBox), So we will call this member function instead of setting the property[Items]]
    Protected Overrides Sub SetItemsCore(ByVal iItems As System.Collections.IList)
        MyBase.SetItemsCore(iItems)
    End Sub

End Class
