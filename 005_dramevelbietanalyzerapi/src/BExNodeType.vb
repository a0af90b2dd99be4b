''' <summary>A kind of hierarchy node (text nodes, or the characteristic's own values) and how its nodes are shown.</summary>
Public Class BExNodeType

    ''' <summary>
    ''' The dimension is held so that SetPresentation can invalidate its request.
    ''' </summary>
    Private pDimension As BExDimension
    Private pName As String
    Private pText As String
    ''' <summary>
    ''' Text presentation with the default text type applies until SetPresentation replaces them.
    ''' </summary>
    Private pPresentation As BExDimension.BExDimensionPresentation = BExDimension.BExDimensionPresentation.TEXT
    Private pTextType As BExDimension.BExDimensionTextType = BExDimension.BExDimensionTextType.DEFAULT
    Private pHasOwnPresentation As Boolean

    Friend Sub New(ByVal iDimension As BExDimension, ByVal iName As String, ByVal iText As String)
        pDimension = iDimension
        pName = iName
        pText = iText
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return pName
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            Return pText
        End Get
    End Property

    Public ReadOnly Property Presentation As BExDimension.BExDimensionPresentation
        Get
            Return pPresentation
        End Get
    End Property

    Public ReadOnly Property TextType As BExDimension.BExDimensionTextType
        Get
            Return pTextType
        End Get
    End Property

    Public ReadOnly Property SupportsText As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Nodes named BExHierarchy.cTextNode offer only text and middle text, while every other node
    ''' type offers all four text lengths.
    ''' </summary>
    Public ReadOnly Property SupportsShortText As Boolean
        Get
            Return pName <> BExHierarchy.cTextNode
        End Get
    End Property

    Public ReadOnly Property SupportsMiddleText As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsLongText As Boolean
        Get
            Return pName <> BExHierarchy.cTextNode
        End Get
    End Property

    ''' <summary>Set once SetPresentation is called: from then on the nodes of this type show as it says, no longer as the characteristic does.</summary>
    Friend ReadOnly Property HasOwnPresentation As Boolean
        Get
            Return pHasOwnPresentation
        End Get
    End Property

    ''' <summary>
    ''' Stores both values without testing them against the Supports properties. It then sets
    ''' HasOwnPresentation, which nothing in this class clears again, and invalidates the
    ''' dimension's request.
    ''' </summary>
    Public Sub SetPresentation(ByVal iPresentation As BExDimension.BExDimensionPresentation, ByVal iTextType As BExDimension.BExDimensionTextType)
        pPresentation = iPresentation
        pTextType = iTextType
        pHasOwnPresentation = True
        pDimension.Request.Invalidate()
    End Sub

End Class
