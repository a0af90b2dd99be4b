''' <summary>
''' Records one step of a navigation through the item tree. Each step holds either a list of meta
''' items with the selected item or a list of item parameters with the selected parameter, and which
''' of these applies depends on the constructor used. Each step is keyed by its step number as text.
''' The inherited Clone is shallow, so cloned steps share the selected objects and lists with the
''' original.
''' </summary>
<CLSCompliant(False)>
Public Class BExCWStep
    Inherits BExCWCollectionEntryBase

#Region "Private Fields"
    Private pStepCount As Integer
    Private pSelectedMetaItem As BExCWMetaItem
    Private pItemParams As BExCWItemParams
    Private pSelectedItemParam As BExCWItemParam
    Private pMetaItems As BExCWMetaItems
    Private pDescription As String
    Private pHelpText As String
    Private pParentName As String
    Private pItemCategory As CWTItemCategory
#End Region

    ''' <summary>
    ''' Builds a meta-item step. Either argument may be Nothing, and the parameter fields stay
    ''' Nothing.
    ''' </summary>
    Friend Sub New(ByVal iStepCount As Integer, ByVal iMetaItem As BExCWMetaItem, ByVal iMetaItems As BExCWMetaItems)
        pStepCount = iStepCount
        pSelectedMetaItem = iMetaItem
        pMetaItems = iMetaItems
        ' The selected item takes precedence when setting the category. The list is consulted only
        ' when no item is given.
        If Not iMetaItem Is Nothing Then
            pItemCategory = iMetaItem.ItemCategory
        ElseIf Not iMetaItems Is Nothing AndAlso iMetaItems.Count > 0 Then
            ' The category is read from the entry at index 0, so it reflects the first listed item
            ' rather than any particular selection.
            pItemCategory = iMetaItems(0).ItemCategory
        End If
    End Sub

    ''' <summary>
    ''' Builds a parameter step. The meta-item fields stay Nothing, and the category is fixed to
    ''' ItemParams whatever the parameters contain.
    ''' </summary>
    Friend Sub New(ByVal iStepCount As Integer, ByVal iParam As BExCWItemParam, ByVal iParams As BExCWItemParams)
        pStepCount = iStepCount
        pSelectedItemParam = iParam
        pItemParams = iParams
        pItemCategory = CWTItemCategory.ItemParams
    End Sub

#Region "Public Properties"

    Protected Overrides ReadOnly Property _Key() As String
        Get
            ' The integer is converted to text, for example a StepCount of 3 gives the key "3" and
            ' -1 gives "-1".
            Return CStr(pStepCount)
        End Get
    End Property

    Public Property StepCount() As Integer
        Get
            Return pStepCount
        End Get
        Set(ByVal Value As Integer)
            ' Changing the step number changes the key, but no KeyChanged event is raised.
            pStepCount = Value
        End Set
    End Property

    Public Property SelectedMetaItem() As BExCWMetaItem
        Get
            Return pSelectedMetaItem
        End Get
        Set(ByVal Value As BExCWMetaItem)
            ' Replacing the selected item does not update ItemCategory, which keeps the value the
            ' constructor chose.
            pSelectedMetaItem = Value
        End Set
    End Property

    Public Property ItemParams() As BExCWItemParams
        Get
            Return pItemParams
        End Get
        Set(ByVal Value As BExCWItemParams)
            pItemParams = Value
        End Set
    End Property

    Public Property SelectedItemParam() As BExCWItemParam
        Get
            Return pSelectedItemParam
        End Get
        Set(ByVal Value As BExCWItemParam)
            pSelectedItemParam = Value
        End Set
    End Property

    Public Property MetaItems() As BExCWMetaItems
        Get
            Return pMetaItems
        End Get
        Set(ByVal Value As BExCWMetaItems)
            pMetaItems = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return pDescription
        End Get
        Set(ByVal Value As String)
            pDescription = Value
        End Set
    End Property

    Public Property HelpText() As String
        Get
            Return pHelpText
        End Get
        Set(ByVal Value As String)
            pHelpText = Value
        End Set
    End Property

    Public Property ParentName() As String
        Get
            Return pParentName
        End Get
        Set(ByVal Value As String)
            pParentName = Value
        End Set
    End Property

    Public Property ItemCategory() As CWTItemCategory
        Get
            Return pItemCategory
        End Get
        Set(ByVal Value As CWTItemCategory)
            ' Category set by a constructor and later only through this setter, so it can differ
            ' from SelectedMetaItem's own category.
            pItemCategory = Value
        End Set
    End Property

#End Region

End Class
