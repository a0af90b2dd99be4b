Imports System.Xml

''' <summary>
''' A jump target (report-to-report receiver) of a query, a RECEIVER element of its definition: a
''' query or workbook (COMPID) or a web address (URL). Jump opens it with the sender cell's
''' selection.
''' </summary>
Public Class BExReciever

    Public Enum BExType
        Document = 0
    End Enum

    Private pRequest As BExRequest
    Private pDefinition As XmlElement

    Friend Sub New(ByVal iRequest As BExRequest, ByVal iDefinition As XmlElement)
        pRequest = iRequest
        pDefinition = iDefinition
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return pDefinition.GetAttribute("NAME")
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            Return pDefinition.GetAttribute("TEXT")
        End Get
    End Property

    ''' <summary>
    ''' Jumps from a data cell (its data row and column, 0 for none) or a characteristic: the
    ''' characteristic values of the cell and the single-value filters go to the receiver as
    ''' PARAM_VALUE "IOBJNM=KEY;...", PARAM_NAME lists the characteristics.
    ''' </summary>
    Public Sub Jump(ByVal iRow As Integer, ByVal iColumn As Integer, ByVal iInfoObject As String)
        Dim lSelection As Dictionary(Of String, String) = BExPlanning.Selection(pRequest.DataProvider.Result, iColumn, iRow)
        Dim lContext As New BExDeSer_RriContext
        lContext.COMPID = pDefinition.GetAttribute("COMPID")
        lContext.URL = pDefinition.GetAttribute("URL")
        lContext.TEMPLATE_ID = ""
        lContext.PARAM_NAME = String.Join(",", lSelection.Keys.Where(Function(k) k <> "KEYFIGURE"))
        lContext.PARAM_VALUE = String.Join(";", lSelection.Where(Function(p) p.Key <> "KEYFIGURE").Select(Function(p) p.Key & "=" & p.Value))
        pRequest.DataProvider.Application.Jump(BExType.Document, lContext)
    End Sub

End Class
