''' <summary>
''' The state of a request: whether it has data, is online, takes input (planning), what currency
''' translation it allows and which structures it has.
''' </summary>
Public Class BExState

    ''' <summary>
    ''' DisabledInput: the query has no input-ready key figure; RestrictedInput: it has, but input is
    ''' switched off; EnabledInput: it takes input. The other names are spellings of these.
    ''' </summary>
    Public Enum BExInputMode
        DisabledInput = 0
        Expanded = DisabledInput
        RestrictedInput = 1
        EnabledInput = 2
        cInputReady = EnabledInput
        ReadWrite = EnabledInput
        INPUTMultiple = EnabledInput
    End Enum

    ''' <summary>NoConversion: no amount key figure; else whether amounts show their original currency or are translated.</summary>
    Public Enum BExCurrencyAvailability
        NoConversion = 0
        OriginalCurrency = 1
        CONVERSION = 2
    End Enum

    Private ReadOnly pRequest As BExRequest

    Friend Sub New(ByVal iRequest As BExRequest)
        pRequest = iRequest
    End Sub

    Private Function HasMember(ByVal iXPath As String) As Boolean
        Return pRequest.Definition IsNot Nothing AndAlso pRequest.Definition.SelectSingleNode(iXPath) IsNot Nothing
    End Function

    Public ReadOnly Property Input() As BExInputMode
        Get
            If Not HasMember("STRUCTURE/MEMBER[@INPUT='X']") Then Return BExInputMode.DisabledInput
            Return If(pRequest.Properties.AllowInput, BExInputMode.EnabledInput, BExInputMode.RestrictedInput)
        End Get
    End Property

    ''' <summary>New planning lines can be typed below the grid: the request takes input.</summary>
    Public ReadOnly Property SupportsNewLines() As Boolean
        Get
            Return Input = BExInputMode.EnabledInput
        End Get
    End Property

    Public ReadOnly Property CurrencyAvailability() As BExCurrencyAvailability
        Get
            If Not HasMember("STRUCTURE/MEMBER[@CURRENCY]") Then Return BExCurrencyAvailability.NoConversion
            If pRequest.Properties.CurrencyTranslationType = "2" Then Return BExCurrencyAvailability.CONVERSION
            Return BExCurrencyAvailability.OriginalCurrency
        End Get
    End Property

    ''' <summary>The query has receivers to jump to.</summary>
    Public ReadOnly Property HasDynamicRecievers() As Boolean
        Get
            Return pRequest.RecieverList.Count > 0
        End Get
    End Property

    ''' <summary>The request has no data yet (its query is not loaded).</summary>
    Public ReadOnly Property Invalid() As Boolean
        Get
            Return pRequest.Definition Is Nothing
        End Get
    End Property

    Public ReadOnly Property IsOnline() As Boolean
        Get
            Return pRequest.DataProvider.Online
        End Get
    End Property

    Public ReadOnly Property NumberOfStructOnRows() As Integer
        Get
            Return pRequest.Dimensions.OnAxis(BExDimension.BExAxis.ROW).FindAll(Function(d) d.IsStructure).Count
        End Get
    End Property

    Public ReadOnly Property NumberOfStuctOnColumns() As Integer
        Get
            Return pRequest.Dimensions.OnAxis(BExDimension.BExAxis.COLUMN).FindAll(Function(d) d.IsStructure).Count
        End Get
    End Property

    ''' <summary>The query's key date (attribute KEYDATE of its definition), "" when it has none.</summary>
    Public ReadOnly Property SRDate() As String
        Get
            If pRequest.Definition Is Nothing Then Return ""
            Return pRequest.Definition.GetAttribute("KEYDATE")
        End Get
    End Property

    Public ReadOnly Property Structure1ObjName() As String
        Get
            Dim lStructure As BExDimension = pRequest.Dimensions.Structure1
            Return If(lStructure Is Nothing, Nothing, lStructure.InfoObject)
        End Get
    End Property

    Public ReadOnly Property Structure2ObjName() As String
        Get
            Dim lStructure As BExDimension = pRequest.Dimensions.Structure2
            Return If(lStructure Is Nothing, Nothing, lStructure.InfoObject)
        End Get
    End Property

End Class
