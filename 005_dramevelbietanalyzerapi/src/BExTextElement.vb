''' <summary>A text of the query (author, key date, InfoProvider, ...) or a filter of a characteristic, as text items show it.</summary>
Public Class BExTextElement

    Public Enum BExSymbolType
        General = 0
        NotDefined = 1
        Constant = General ' the query's own texts (author, key date, ...), which the properties dialog lists as constants
    End Enum

    Public Enum BExValueType
        Unknown = 0
        Variables = 1
        Variable_values = 2
    End Enum

    Private pID As String
    Private pCaption As String
    Private pValue As String
    Private pSymbolType As BExSymbolType
    Private pValueType As BExValueType

    Friend Sub New(ByVal iID As String, ByVal iCaption As String, ByVal iValue As String, ByVal iSymbolType As BExSymbolType, ByVal iValueType As BExValueType)
        pID = iID
        pCaption = iCaption
        pValue = iValue
        pSymbolType = iSymbolType
        pValueType = iValueType
    End Sub

    Public ReadOnly Property ID As String
        Get
            Return pID
        End Get
    End Property

    Public ReadOnly Property Caption As String
        Get
            Return pCaption
        End Get
    End Property

    Public ReadOnly Property Value As String
        Get
            Return pValue
        End Get
    End Property

    Public ReadOnly Property DisplayString As String
        Get
            Return pCaption & ": " & pValue
        End Get
    End Property

    Public ReadOnly Property SymbolType As BExSymbolType
        Get
            Return pSymbolType
        End Get
    End Property

    Public ReadOnly Property ValueType As BExValueType
        Get
            Return pValueType
        End Get
    End Property

End Class
