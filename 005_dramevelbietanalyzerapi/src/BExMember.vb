''' <summary>A member of a structure: a key figure of the InfoProvider or a local formula on the other members.</summary>
Public Class BExMember

    Public Enum BExMemberType
        KeyFigure = 0
        LocalFormula = 1
        LOCAL_FORMULA = 1
    End Enum

    Public Enum BExVisibility
        Hidden = 0
        No = 0
        SHOWN = 1
        VIn = 1
        RightResult = 1
    End Enum

    Private pMembers As BExMembers
    Private pElementUID As String
    Private pText As String
    Friend pKeyFigure As String
    Friend pTerm As BExMembers.BExTerm
    Friend pVisibility As BExVisibility = BExVisibility.SHOWN
    Friend pEmphasis As Boolean
    Friend pScalingFactor As Integer
    Friend pPrecision As Integer = -1

    Friend Sub New(ByVal iMembers As BExMembers, ByVal iElementUID As String, ByVal iText As String, ByVal iKeyFigure As String)
        pMembers = iMembers
        pElementUID = iElementUID
        pText = iText
        pKeyFigure = iKeyFigure
    End Sub

    Public ReadOnly Property Members As BExMembers
        Get
            Return pMembers
        End Get
    End Property

    Public ReadOnly Property ElementUID As String
        Get
            Return pElementUID
        End Get
    End Property

    ''' <summary>The member's key as the grid and cell formulas use it.</summary>
    Public ReadOnly Property Member As String
        Get
            Return pElementUID
        End Get
    End Property

    ''' <summary>The member's key as the filter items read it from a row of GetMemberList.</summary>
    Public ReadOnly Property CharacteristicValueInternal As String
        Get
            Return pElementUID
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            Return pText
        End Get
    End Property

    Friend WriteOnly Property NewText As String
        Set(ByVal value As String)
            pText = value
        End Set
    End Property

    ''' <summary>1-based position among the structure's members.</summary>
    Public ReadOnly Property Position As Integer
        Get
            Return pMembers.IndexOf(pElementUID) + 1
        End Get
    End Property

    Public ReadOnly Property Type As BExMemberType
        Get
            Return If(pTerm Is Nothing, BExMemberType.KeyFigure, BExMemberType.LocalFormula)
        End Get
    End Property

    Public ReadOnly Property Visiblity As BExVisibility
        Get
            Return pVisibility
        End Get
    End Property

    ''' <summary>The local formula as text, members in quotes: 'Revenue' / 'Quantity'.</summary>
    Public ReadOnly Property FormulaString As String
        Get
            Return If(pTerm Is Nothing, "", pTerm.ToString)
        End Get
    End Property

    ''' <summary>Highlighting, scaling factor (power of ten) and decimal places of the member's values.</summary>
    Public Sub SetValueProperties(ByVal iEmphasis As Boolean, ByVal iScalingFactor As Integer, ByVal iPrecision As Integer)
        pEmphasis = iEmphasis
        pScalingFactor = iScalingFactor
        pPrecision = iPrecision
        pMembers.Dimension.Request.Invalidate()
    End Sub

    ''' <summary>Deletes the member (a local formula) from its structure.</summary>
    Public Sub Delete()
        pMembers.Remove(Me)
    End Sub

End Class
