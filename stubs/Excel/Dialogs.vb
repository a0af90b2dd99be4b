''' <summary>
''' Excel stand-in: the built-in dialogs, by number.
''' </summary>
Public Class Dialogs
    Private ReadOnly pApplication As Application

    Friend Sub New(ByVal iApplication As Application)
        pApplication = iApplication
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Dialog
        Get
            ' Excel has many more built-in dialogs; here any other number raises an error.
            If Index <> 5 AndAlso Index <> 161 AndAlso Index <> 229 Then Throw ExcelError.Com("The stand-in has no built-in dialog " & Index)
            Return New Dialog(pApplication, Index)
        End Get
    End Property
End Class
