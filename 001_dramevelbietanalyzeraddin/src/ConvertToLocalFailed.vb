''' <summary>
''' A value typed into an input-ready cell is no local calculation on the old value (such as "*2",
''' "+10%"); BExItemGrid.ConvertLocalCalc raises it and the sheet change then treats the input as
''' a plain value or rejects it.
''' </summary>
Public Class ConvertToLocalFailed
    Inherits Exception
End Class
