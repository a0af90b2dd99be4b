''' <summary>
''' Excel stand-in: the macro editor, as far as its active project.
''' </summary>
Public Class VBE
    Private ReadOnly pApplication As Application

    Friend Sub New(ByVal iApplication As Application)
        pApplication = iApplication
    End Sub

    Public ReadOnly Property ActiveVBProject As VBProject
        Get
            Return pApplication.ActiveWorkbook?.VBProject
        End Get
    End Property
End Class
