''' <summary>An attribute of a characteristic; when visible it is shown as a display attribute beside the characteristic's values.</summary>
Public Class BExAttribute

    ''' <summary>
    ''' KeyAndText and Key_And_Text share the value 2, and TextAndKey and Text_And_Key share 3, so
    ''' either spelling stores the same presentation and the two compare equal.
    ''' </summary>
    Public Enum BExPresentation
        Key = 0
        Text = 1
        KeyAndText = 2
        Key_And_Text = 2
        TextAndKey = 3
        Text_And_Key = 3
    End Enum

    Private pDimension As BExDimension
    Private pName As String
    Private pText As String
    Private pPosition As Integer
    ''' <summary>
    ''' Starts False, and the constructor leaves it that way, so a new attribute stays hidden until
    ''' SetVisibility or SetPresentation turns it on.
    ''' </summary>
    Private pVisible As Boolean
    ''' <summary>
    ''' Key presentation and the DEFAULT text type apply until SetPresentation replaces them.
    ''' </summary>
    Private pPresentation As BExPresentation = BExPresentation.Key
    Private pTextType As BExDimension.BExDimensionTextType = BExDimension.BExDimensionTextType.DEFAULT

    Friend Sub New(ByVal iDimension As BExDimension, ByVal iName As String, ByVal iText As String, ByVal iPosition As Integer)
        pDimension = iDimension
        pName = iName
        pText = iText
        pPosition = iPosition
    End Sub

    Public ReadOnly Property AttributeName As String
        Get
            Return pName
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            Return pText
        End Get
    End Property

    Public ReadOnly Property Position As Integer
        Get
            Return pPosition
        End Get
    End Property

    Public ReadOnly Property Visible As Boolean
        Get
            Return pVisible
        End Get
    End Property

    Public ReadOnly Property Presentation As BExPresentation
        Get
            Return pPresentation
        End Get
    End Property

    Public ReadOnly Property TextType As BExDimension.BExDimensionTextType
        Get
            Return pTextType
        End Get
    End Property

    ''' <summary>Attribute values are keys; they have no texts of their own.</summary>
    Public ReadOnly Property SupportsText As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Like SupportsText, the short, middle and long text flags are fixed at False whatever the
    ''' dimension supports.
    ''' </summary>
    Public ReadOnly Property SupportsShortText As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsMiddleText As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsLongText As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub SetVisibility(ByVal iVisible As Boolean)
        pVisible = iVisible
        ' Each visibility change invalidates the owning request, so its result is computed again
        ' with the new set of display attributes.
        pDimension.Request.Invalidate()
    End Sub

    ''' <summary>Shows the attribute with the presentation and text type at a 1-based position among the displayed attributes.</summary>
    Public Sub SetPresentation(ByVal iPresentation As BExPresentation, ByVal iTextType As BExDimension.BExDimensionTextType, ByVal iPosition As Integer)
        pPresentation = iPresentation
        pTextType = iTextType
        pPosition = iPosition
        ' Setting a presentation therefore always makes the attribute visible and invalidates the
        ' request once. The three fields are assigned first, so the recomputation already sees
        ' them.
        SetVisibility(True)
    End Sub

End Class
