''' <summary>
''' Holds one parameter definition: its name, display texts, category, parent name and the
''' collection of values it can take. As a collection entry it is keyed by Name and inherits Clone,
''' which copies the fields shallowly and drops event handlers, so a clone shares the same Values
''' collection as its source.
''' </summary>
<System.CLSCompliant(False)> _
Public Class BExCWItemParam
    Inherits BExCWCollectionEntryBase

#Region "Private Fields"
    Private pValues As BExCWParamValues
    Private pHasChildren As Boolean
    Private pName As String
    Private pDescription As String
    Private pHelpText As String
    Private pParentName As String
    Private pParamCategory As CWTParamCategory
#End Region

    ''' <summary>
    ''' Every field starts at its default, so Values and Name stay Nothing until code in the same
    ''' assembly sets them.
    ''' </summary>
    Friend Sub New()

    End Sub

#Region "Public Properties"

    Protected Overrides ReadOnly Property _Key() As String
        Get
            Return pName
        End Get
    End Property

    Public Property Values() As BExCWParamValues
        Get
            Return pValues
        End Get
        Set(ByVal Value As BExCWParamValues)
            pValues = Value
        End Set
    End Property

    ''' <summary>
    ''' This flag is stored as set and is not computed from or checked against Values.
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
            ' Name is also the key, but this setter does not call OnKeyChanged, so renaming raises
            ' no KeyChanged event.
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

    Public Property ParamCategory() As CWTParamCategory
        Get
            Return pParamCategory
        End Get
        Set(ByVal Value As CWTParamCategory)
            pParamCategory = Value
        End Set
    End Property

#End Region

End Class
