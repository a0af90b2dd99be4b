''' <summary>What the filter items (checkbox, radio button and dropdown groups) share about their texts.</summary>
Friend NotInheritable Class BExFilterHelper

    ''' <summary>The length limit of a filter text, by the place that shows it (0: no limit).</summary>
    Friend Enum FilterTextType
        RadioGroupMultipleSelection = 0
    End Enum

End Class
