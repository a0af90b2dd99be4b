''' <summary>
''' A cell style and number format on a rectangle of the grid (X1..X2, Y1..Y2). The result's formats
''' hold 0-based grid coordinates; BExFormats.SubSet hands out copies relative to the part asked for.
''' </summary>
Public Class BExFormat

    Public Enum BExStyle
        SAPBEXstdData
        SAPBEXinputData
        SAPBEXstdEmphASNavBlock
        bexsIdentKeyEven
        bexsKeyFigureNormal
        bexsKeyFigureEmphasised
        BEX_CHANGEABLE_CELL
        BOLD
        BexAlternateText
        BexCheckBox
        BExItemLabel
        BExItemInput
        E_Stammdkopf
        ExceptionText
        ExceptionActiveCell
        conditionactive1
        conditionnotactive2
        excData
        excDataEmph
        SAPBEXexcGood1 = 19
        SAPBEXexcGood2
        SAPBEXexcGood3
        SAPBEXexcCritical4
        SAPBEXexcCritical5
        SAPBEXexcCritical6
        SAPBEXexcBad7
        SAPBEXexcBad8
        SAPBEXexcBad9
        excSummation
        excSummationEmph
        excInputReadModeWN
    End Enum

    Private pStyle As String
    Private pVBFormat As Object
    Private pContent As String

    Public Property X1 As Integer
    Public Property X2 As Integer
    Public Property Y1 As Integer
    Public Property Y2 As Integer

    ''' <summary>A format of a workbook style (name) and an Excel number format ("" for none).</summary>
    Public Sub New(ByVal iStyle As String, ByVal iVBFormat As Object)
        pStyle = iStyle
        pVBFormat = iVBFormat
        pContent = ""
    End Sub

    Friend Sub New(ByVal iStyle As String, ByVal iVBFormat As Object, ByVal iContent As String, ByVal iX1 As Integer, ByVal iY1 As Integer, ByVal iX2 As Integer, ByVal iY2 As Integer)
        Me.New(iStyle, iVBFormat)
        pContent = iContent
        X1 = iX1
        Y1 = iY1
        X2 = iX2
        Y2 = iY2
    End Sub

    Public ReadOnly Property Style As String
        Get
            Return pStyle
        End Get
    End Property

    Public ReadOnly Property VBFormat As Object
        Get
            Return pVBFormat
        End Get
    End Property

    ''' <summary>What the cells hold: T text, N number, X a data cell of a structure member ("TNNX": a structure member's data).</summary>
    Public ReadOnly Property Content As String
        Get
            Return pContent
        End Get
    End Property

End Class
