Imports System.Xml

Namespace variables

    ''' <summary>
    ''' A variable of a query (a VARIABLE element of its definition): it restricts one characteristic
    ''' (IOBJNM) with the values entered for it, or with its default values until then. ENTRY="M"
    ''' makes a value mandatory.
    ''' </summary>
    Public Class BExVariable

        Private pName As String
        Private pText As String
        Private pInfoObject As String
        Private pMandatory As Boolean
        Friend Values As New List(Of BExFilters.BExSelectOptionLine)
        Friend Defaults As New List(Of BExFilters.BExSelectOptionLine)

        Friend Sub New(ByVal iDefinition As XmlElement)
            pName = iDefinition.GetAttribute("VNAM")
            pText = iDefinition.GetAttribute("TEXT")
            pInfoObject = iDefinition.GetAttribute("IOBJNM")
            pMandatory = iDefinition.GetAttribute("ENTRY") = "M"
            If iDefinition.GetAttribute("DEFAULT") <> "" Then
                Defaults.Add(BExVariables.NewLine("I", If(iDefinition.GetAttribute("DEFAULT_HIGH") = "", "EQ", "BT"), iDefinition.GetAttribute("DEFAULT"), iDefinition.GetAttribute("DEFAULT_HIGH")))
            End If
            Values.AddRange(Defaults)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return pName
            End Get
        End Property

        Public ReadOnly Property Text As String
            Get
                Return pText
            End Get
        End Property

        Friend ReadOnly Property InfoObject As String
            Get
                Return pInfoObject
            End Get
        End Property

        Friend ReadOnly Property Mandatory As Boolean
            Get
                Return pMandatory
            End Get
        End Property

    End Class

End Namespace
