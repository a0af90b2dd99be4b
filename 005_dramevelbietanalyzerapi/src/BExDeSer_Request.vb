''' <summary>The navigation state of a data provider's request in the stored design.</summary>
Public Structure BExDeSer_Request
    Public HANDLE As String
    Public Properties As BExDeSer_Properties()
    Public Dimensions As BExDeSer_Dim()
    Public Members As BExDeSer_Mem()
    Public Attributes As BExDeSer_Atr()
    Public Cells As BExDeSer_Cel()
    Public Drill As BExDeSer_Drill()
    Public Conditions As BExDeSer_Con()
    Public Factors As BExDeSer_Fac()
    Public Var As BExDeSer_Var()
    Public STATE As BExDeSer_State
End Structure
