''' <summary>
''' One cell style of a theme: its background, font and borders. Colour indexes and line
''' styles are the spreadsheet's own numbers; a new style starts with no fill, the automatic font
''' colour and no borders.
''' </summary>
Public Class BExSemanticStyle
    Private Const cNone As Integer = -4142
    Private Const cAutomatic As Integer = -4105

    Public Enum BExBorderWeight
        borderHairline
        borderThin
        borderMedium
        borderThick
    End Enum

    Public Class BExColor
        Public Property Red As Integer
        Public Property Green As Integer
        Public Property Blue As Integer
    End Class

    Public Class BExFont
        Public Property FontName As String = "Arial"
        Public Property Size As Integer = 10
        Public Property Bold As Boolean
        Public Property Italic As Boolean
        Public Property SubScript As Boolean
        Public Property SuperScript As Boolean
        Public Property UnderlineStyle As Integer = cNone
        Public Property ColorIndex As Integer = cAutomatic
        Public Property ForeColor As New BExColor
    End Class

    Public Class BExBorder
        Inherits BExColor
        Public Property ColorIndex As Integer = cAutomatic
        ''' <summary>The line style.</summary>
        Public Property Type As Integer = cNone
    End Class

    Public Property Indent As Integer
    Public Property ColorIndex As Integer = cNone
    Public Property BackColor As New BExColor
    Public Property Font As New BExFont
    Public Property TopBorder As New BExBorder
    Public Property BottomBorder As New BExBorder
    Public Property LeftBorder As New BExBorder
    Public Property RightBorder As New BExBorder

End Class
