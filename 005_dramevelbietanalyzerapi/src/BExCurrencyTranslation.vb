Imports System.Xml

''' <summary>
''' Currency translation: the currencies, translation types and exchange rates of the backend
''' (OLAP command GET_CURRENCY_TRANSLATION, read once), and the conversion of key figure values
''' into the target currency that a request's properties choose.
''' </summary>
Public Class BExCurrencyTranslation

    ''' <summary>A currency or a translation type: key and text.</summary>
    Public MustInherit Class BExEntry
        Public ReadOnly Property Name As String
        Public ReadOnly Property Text As String

        Friend Sub New(ByVal iName As String, ByVal iText As String)
            Name = iName
            Text = iText
        End Sub
    End Class

    ''' <summary>A currency.</summary>
    Public Class BExCurrency
        Inherits BExEntry
        Friend Sub New(ByVal iName As String, ByVal iText As String)
            MyBase.New(iName, iText)
        End Sub
    End Class

    ''' <summary>A translation type (its exchange rates, e.g. average or closing rate).</summary>
    Public Class BExTranslation
        Inherits BExEntry
        Friend Sub New(ByVal iName As String, ByVal iText As String)
            MyBase.New(iName, iText)
        End Sub
    End Class

    Private Shared pDefinition As XmlElement

    Private Shared ReadOnly Property Definition As XmlElement
        Get
            If pDefinition Is Nothing Then pDefinition = BExRequest.Backend("GET_CURRENCY_TRANSLATION")
            Return pDefinition
        End Get
    End Property

    Public Shared ReadOnly Property Currencies As BExCurrency()
        Get
            Return (From lElement As XmlElement In Definition.SelectNodes("CURRENCY") _
                    Select New BExCurrency(lElement.GetAttribute("NAME"), lElement.GetAttribute("TEXT"))).ToArray
        End Get
    End Property

    ''' <summary>The translation types that have rates into or out of a currency (all of them for none).</summary>
    Public Shared Function Translations(ByVal iCurrencyName As String) As BExTranslation()
        Return (From lElement As XmlElement In Definition.SelectNodes("TRANSLATION") _
                Where String.IsNullOrEmpty(iCurrencyName) OrElse Definition.SelectSingleNode("RATE[@TRANSLATION='" & lElement.GetAttribute("NAME") & "' and (@TO='" & iCurrencyName & "' or @FROM='" & iCurrencyName & "')]") IsNot Nothing _
                Select New BExTranslation(lElement.GetAttribute("NAME"), lElement.GetAttribute("TEXT"))).ToArray
    End Function

    ''' <summary>
    ''' A fact value of a key figure in the request's target currency. The source currency is the
    ''' fact column that the key figure's UNIT names (or the UNIT itself); without a translation to
    ''' a currency (type 2 or 3) or without a rate, the value stays as it is.
    ''' </summary>
    Friend Shared Function Translate(ByVal iRequest As BExRequest, ByVal iKeyFigure As String, ByVal iValue As Double, ByVal iFact As String()) As Double
        Dim lType As String = iRequest.Properties.CurrencyTranslationType
        Dim lTarget As String = iRequest.Properties.CurrencyName
        Dim lKeyFigure As XmlElement = iRequest.KeyFigure(iKeyFigure)
        If (lType <> "2" AndAlso lType <> "3") OrElse String.IsNullOrEmpty(lTarget) OrElse lKeyFigure Is Nothing Then Return iValue
        Dim lColumn As Integer
        Dim lSource As String = lKeyFigure.GetAttribute("UNIT")
        If iRequest.FactColumns.TryGetValue(lSource, lColumn) Then lSource = iFact(lColumn)
        If lSource = "" OrElse lSource = lTarget Then Return iValue
        Dim lRate As XmlElement
        Dim lTranslation As String = "@TRANSLATION='" & iRequest.Properties.CurrencyTranslationName & "' and "
        lRate = CType(Definition.SelectSingleNode("RATE[" & lTranslation & "@FROM='" & lSource & "' and @TO='" & lTarget & "']"), XmlElement)
        If lRate IsNot Nothing Then Return iValue * Double.Parse(lRate.GetAttribute("RATE"), Globalization.CultureInfo.InvariantCulture)
        lRate = CType(Definition.SelectSingleNode("RATE[" & lTranslation & "@FROM='" & lTarget & "' and @TO='" & lSource & "']"), XmlElement)
        If lRate IsNot Nothing Then Return iValue / Double.Parse(lRate.GetAttribute("RATE"), Globalization.CultureInfo.InvariantCulture)
        Return iValue
    End Function

End Class
