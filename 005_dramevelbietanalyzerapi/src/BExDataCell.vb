''' <summary>A computed data cell of a result: its value, its query cell and the alert level exceptions give it.</summary>
Public Class BExDataCell

    Public Enum BExAlertLevel
        Good1 = 1
        Good2 = 2
        Good3 = 3
        Critical4 = 4
        Critical5 = 5
        Critical6 = 6
        Bad7 = 7
        Bad8 = 8
        Bad9 = 9
    End Enum

    ''' <summary>Nothing when no fact row contributes.</summary>
    Friend Value As Double?
    Friend Cell As BExCell
    ''' <summary>0 when no exception applies.</summary>
    Friend AlertLevel As BExAlertLevel
    Friend IsResult As Boolean

End Class
