''' <summary>
''' Describes one meta item: its name, display texts, category, parent name, nested child items and
''' the parameters it takes. Children is a BExCWMetaItems, so items can nest to any depth. The key
''' comes from Name, and the inherited Clone copies these fields shallowly, so a clone shares the
''' same Children and Parameters collections with its source.
''' </summary>
<System.CLSCompliant(False)> _
Public Class BExCWMetaItem
    Inherits BExCWCollectionEntryBase

#Region "Private Fields"
    Private pChildren As BExCWMetaItems
    Private pHasChildren As Boolean
    Private pName As String
    Private pDescription As String
    Private pHelpText As String
    Private pParentName As String
    Private pItemCategory As CWTItemCategory
    Private pParameters As BExCWItemParams
#End Region

    ''' <summary>
    ''' Both collections start as Nothing; callers must assign Children and Parameters before
    ''' reading from them.
    ''' </summary>
    Friend Sub New()

    End Sub

#Region "Public Properties"

    <System.CLSCompliant(False)> _
    Protected Overrides ReadOnly Property _Key() As String
        Get
            ' A Nothing Name gives a Nothing key.
            Return pName
        End Get
    End Property

    Public Property Children() As BExCWMetaItems
        Get
            Return pChildren
        End Get
        Set(ByVal Value As BExCWMetaItems)
            pChildren = Value
        End Set
    End Property

    ''' <summary>
    ''' This flag is independent of Children and can disagree with it, for example true while
    ''' Children is Nothing.
    ''' </summary>
    Public Property HasChildren() As Boolean
        Get
            Return pHasChildren
        End Get
        Set(ByVal Value As Boolean)
            pHasChildren = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal Value As String)
            ' Renaming changes the key without calling OnKeyChanged, so no KeyChanged event fires.
            pName = Value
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
            pItemCategory = Value
        End Set
    End Property

    Public Property Parameters() As BExCWItemParams
        Get
            Return pParameters
        End Get
        Set(ByVal Value As BExCWItemParams)
            pParameters = Value
        End Set
    End Property

#End Region

End Class
