''' <summary>
''' Excel stand-in: the window of a workbook; it fills the stand-in's main window, the sheet's
''' cells starting at its top left corner.
''' </summary>
Public Class Window
    Private ReadOnly pWorkbook As Workbook
    Private pCaption As String
    ''' <summary>The window (class EXCEL7) in the window system.</summary>
    Friend ReadOnly Hwnd As Integer

    Friend Sub New(ByVal iWorkbook As Workbook)
        pWorkbook = iWorkbook
        Hwnd = User32.StandInWindow(0, iWorkbook.Application.DeskHwnd, "EXCEL7", iWorkbook.Name)
        Caption = iWorkbook.Name
    End Sub

    Public Property Caption As String
        Get
            Return pCaption
        End Get
        Set(ByVal value As String)
            pCaption = value
            User32.SetWindowTextA(Hwnd, value)
        End Set
    End Property

    Public Property Visible As Boolean = True
    Public Property Zoom As Double = 100

    Public ReadOnly Property Application As Application
        Get
            Return pWorkbook.Application
        End Get
    End Property

    Public ReadOnly Property Left As Double
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property Width As Double
        Get
            Return Application.Width
        End Get
    End Property

    ''' <summary>Maximized (-4137) inside the main window.</summary>
    Public ReadOnly Property WindowState As Integer
        Get
            Return -4137
        End Get
    End Property

    Public ReadOnly Property DisplayRightToLeft As Boolean
        Get
            Return pWorkbook.ActiveWorksheet IsNot Nothing AndAlso pWorkbook.ActiveWorksheet.DisplayRightToLeft
        End Get
    End Property

    ''' <summary>The shape, else the cell, under a point of the screen (pixels); Nothing outside the sheet.</summary>
    Public Function RangeFromPoint(ByVal x As Integer, ByVal y As Integer) As Object
        Dim lSheet As Worksheet = pWorkbook.ActiveWorksheet
        Dim lPoint As System.Drawing.Point = Application.Window.PointToClient(New System.Drawing.Point(x, y))
        If lSheet Is Nothing OrElse lPoint.X < 0 OrElse lPoint.Y < 0 Then Return Nothing
        Dim lLeft As Double = lPoint.X * 0.75 * 100 / Zoom, lTop As Double = lPoint.Y * 0.75 * 100 / Zoom
        For i As Integer = lSheet.ShapeList.Count - 1 To 0 Step -1
            Dim s As Shape = lSheet.ShapeList(i)
            If s.IsVisible AndAlso lLeft >= s.Left AndAlso lLeft <= s.Left + s.Width AndAlso lTop >= s.Top AndAlso lTop <= s.Top + s.Height Then Return s
        Next
        Return lSheet.CellAtPoint(lLeft, lTop)
    End Function
End Class
