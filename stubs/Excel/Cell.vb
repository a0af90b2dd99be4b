''' <summary>
''' Excel stand-in: what one cell holds (kept only for cells that hold something).
''' </summary>
Friend Class Cell
    Friend Value As Object
    Friend Formula As String
    Friend Style As String = "Normal"
    Friend NumberFormat As String = "General"
    Friend IndentLevel As Integer
    Friend WrapText As Boolean
    Friend Locked As Boolean = True
    Friend Comment As Comment
    Friend ReadOnly Borders As New Borders()

    Friend ReadOnly Property IsEmpty As Boolean
        Get
            Return Value Is Nothing AndAlso Formula Is Nothing AndAlso Style = "Normal" AndAlso NumberFormat = "General" AndAlso IndentLevel = 0 AndAlso Not WrapText AndAlso Locked AndAlso Comment Is Nothing
        End Get
    End Property

    Friend ReadOnly Property HasContent As Boolean
        Get
            Return Value IsNot Nothing OrElse Formula IsNot Nothing
        End Get
    End Property

    ''' <summary>The text the cell shows.</summary>
    Friend ReadOnly Property Text As String
        Get
            ' A formula with no value shows its own text here, while Excel's Text shows the
            ' computed result.
            If Formula IsNot Nothing AndAlso Value Is Nothing Then Return Formula
            ' NumberFormat is ignored here, while Excel's Text shows the value in the cell's
            ' number format.
            If TypeOf Value Is Double Then Return CDbl(Value).ToString(Globalization.CultureInfo.CurrentCulture)
            If TypeOf Value Is Boolean Then Return If(CBool(Value), "TRUE", "FALSE")
            Return If(Value Is Nothing, "", CStr(Value))
        End Get
    End Property

    Friend Function Clone() As Cell
        Dim lCell As Cell = CType(MemberwiseClone(), Cell)
        If Comment IsNot Nothing Then lCell.Comment = New Comment(Comment.Text())
        Return lCell
    End Function
End Class
