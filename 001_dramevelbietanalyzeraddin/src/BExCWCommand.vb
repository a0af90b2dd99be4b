''' <summary>
''' Represents a Command Wizzard command
''' </summary>
<CLSCompliant(False)> _
Public Class BExCWCommand
    Inherits BExCWCollectionEntryBase


    ''' <summary>
    ''' Accepts only a non-Nothing table that has a "CMD" entry, takes the name from that entry and
    ''' keeps the given table as the key/value notation; any other input throws.
    ''' </summary>
    Public Sub New(ByVal iKeyValueNotation As Hashtable)
        If Not iKeyValueNotation Is Nothing AndAlso iKeyValueNotation.Contains("CMD") Then
            pName = CStr(iKeyValueNotation("CMD"))
            pKeyValueNotation = iKeyValueNotation
        Else
            Throw New Exception("Invalid Command")
        End If
    End Sub

    ''' <summary>
    ''' Builds a fresh notation table holding just the "CMD" entry, so this constructor and the
    ''' public one both leave the table with "CMD" set to the name.
    ''' </summary>
    Friend Sub New(ByVal iName As String)
        pName = iName
        pKeyValueNotation = New Hashtable()
        pKeyValueNotation.Add("CMD", pName)
    End Sub


    ''' <summary>
    ''' The collection key is the command name, so renaming changes the key.
    ''' </summary>
    Protected Overrides ReadOnly Property _Key() As String
        Get
            Return pName
        End Get
    End Property

    Private pName As String

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal value As String)
            ' Only the name changes; the "CMD" entry in KeyValueNotation keeps its earlier value.
            pName = value
        End Set
    End Property

    Private pDescription As String
    Public Property Description() As String
        Get
            Return pDescription
        End Get
        Set(ByVal value As String)
            pDescription = value
        End Set
    End Property

    Private pHelpText As String

    Public Property HelpText() As String
        Get
            Return pHelpText
        End Get
        Set(ByVal value As String)
            pHelpText = value
        End Set
    End Property

    Private pKeyValueNotation As Hashtable
    ''' <summary>
    ''' Callers cannot replace the table, but they can change its entries.
    ''' </summary>
    Public ReadOnly Property KeyValueNotation() As Hashtable
        Get
            Return pKeyValueNotation
        End Get
    End Property


End Class
