''' <summary>
''' An icon on a grid cell: a hierarchy node that can be expanded or collapsed, or a sort icon on a
''' caption or key figure. Coordinate is 0-based, X and Y are 1-based (column, row) of the same cell.
''' </summary>
Public Class BExSymbol

    Public Enum SymbolType
        HIERARCHY_POSITIVE_NODE = 1
        Expanded = 1
        collapse = 1
        cAttribute = 1
        cCaption = 1
        HIERARCHY_NEGATIVE_NODE = 2
        Collapsed = 2
        expand = 2
        cCharacteristic = 2
        EXPAND_ALL = 3
        Leaf = 4
        HIE_SORT_KEY = 5
        HIE_SORT_TXT = 6
        NAV_ATTR_SORT_KEY = 7
        NAV_ATTR_SORT_DESCR = 8
        KEY_FIGURE_SORT = 9
        VALUE = 9
        NAV_ATTRIBUTE_DOC = 10
        filter = 11
        ascending = 12
        descending = 13
        up = 14
        down = 15
        both = 16
    End Enum

    Private pType As SymbolType
    Private pCoordinate As Point
    Private pAxis As BExDimension.BExAxis
    Private pPosition As String
    Private pText As String
    Private pSubText As String
    Private pTLevel As Integer

    Friend Sub New(ByVal iType As SymbolType, ByVal iX As Integer, ByVal iY As Integer, ByVal iAxis As BExDimension.BExAxis, ByVal iPosition As String, ByVal iText As String, ByVal iSubText As String, ByVal iTLevel As Integer)
        pType = iType
        pCoordinate = New Point(iX, iY)
        pAxis = iAxis
        pPosition = iPosition
        pText = iText
        pSubText = iSubText
        pTLevel = iTLevel
    End Sub

    Public ReadOnly Property Type As SymbolType
        Get
            Return pType
        End Get
    End Property

    Public ReadOnly Property Coordinate As Point
        Get
            Return pCoordinate
        End Get
    End Property

    Public ReadOnly Property X As Integer
        Get
            Return pCoordinate.X + 1
        End Get
    End Property

    Public ReadOnly Property Y As Integer
        Get
            Return pCoordinate.Y + 1
        End Get
    End Property

    Public ReadOnly Property Axis As BExDimension.BExAxis
        Get
            Return pAxis
        End Get
    End Property

    ''' <summary>The hierarchy node the icon expands or collapses.</summary>
    Public ReadOnly Property Position As String
        Get
            Return pPosition
        End Get
    End Property

    ''' <summary>For a sort icon: the characteristic (or structure) it sorts.</summary>
    Public ReadOnly Property Text As String
        Get
            Return pText
        End Get
    End Property

    ''' <summary>For a sort icon: the attribute or the structure member it sorts by, "" for the characteristic itself.</summary>
    Public ReadOnly Property SubText As String
        Get
            Return pSubText
        End Get
    End Property

    ''' <summary>Hierarchy level of the node, 1 for a root.</summary>
    Public ReadOnly Property TLevel As Integer
        Get
            Return pTLevel
        End Get
    End Property

    ''' <summary>Icon steps to the right within the cell (the hierarchy icon moves by its level).</summary>
    Public ReadOnly Property IconShift As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>Documents are not kept by the backend, so no icon links to one.</summary>
    Public ReadOnly Property URL As String
        Get
            Return ""
        End Get
    End Property

End Class
