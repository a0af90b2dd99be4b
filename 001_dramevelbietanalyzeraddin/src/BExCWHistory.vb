''' <summary>
''' The steps the command wizard has gone through, so that Back returns to the step before.
''' </summary>
<CLSCompliant(False)>
Public NotInheritable Class BExCWHistory

    Private Shared ReadOnly psSteps As New Stack(Of BExCWStep)

    Private Sub New()
    End Sub

    Public Shared Sub Add(ByVal iStep As BExCWStep)
        psSteps.Push(iStep)
    End Sub

    ''' <summary>Takes the last step off the history; Nothing when there is none.</summary>
    Public Shared ReadOnly Property Back() As BExCWStep
        Get
            If psSteps.Count = 0 Then Return Nothing
            Return psSteps.Pop()
        End Get
    End Property

End Class
