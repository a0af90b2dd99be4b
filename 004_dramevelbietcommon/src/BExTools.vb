''' <summary>
''' Starts the designer programs. The query and report designers are separate programs that are
''' not part of this build (stand-in): asking for one reports it as not installed.
''' </summary>
Public Class BExTools

    ''' <summary>What the add-in hands a query designer before it runs it.</summary>
    Public Interface IQueryDesigner
        Property QueryName As String
        Property QueryUid As String
        Property QueryGenUniId As String
        Property InfoProviderName As String
        ''' <summary>Runs the designer; True when the query was saved.</summary>
        ReadOnly Property Run As Boolean
    End Interface

    ''' <summary>The query designer in the folder iPath.</summary>
    Public Shared Function QueryDesigner(ByVal iPath As String) As IQueryDesigner
        Throw NotInstalled(iPath, "BExQueryDesigner.dll")
    End Function

    ''' <summary>The report designer in the folder iPath; its Run opens a query view.</summary>
    Public Shared Function ReportDesigner(ByVal iPath As String) As Object
        Throw NotInstalled(iPath, "BExReportDesigner.dll")
    End Function

    Private Shared Function NotInstalled(ByVal iPath As String, ByVal iFile As String) As IO.FileNotFoundException
        Return New IO.FileNotFoundException("The designer is not installed.", IO.Path.Combine(iPath, iFile))
    End Function

End Class
