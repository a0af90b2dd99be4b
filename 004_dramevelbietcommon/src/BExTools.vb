''' <summary>
''' Starts the designer programs. The query and report designers are separate programs that are
''' not part of this build (stand-in): asking for the query designer reports it as not installed;
''' the report designer's stand-in takes the query view it is handed and returns.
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
        Return New ReportDesignerStandIn
    End Function

    ''' <summary>Stand-in for the report designer program: it opens the query view (traced) and returns as the program does when the user closes it.</summary>
    Private Class ReportDesignerStandIn
        Public Sub Run(ByVal iQueryViewName As String)
            BExTrace.WriteLine("Report designer: query view " & iQueryViewName)
        End Sub
    End Class

    Private Shared Function NotInstalled(ByVal iPath As String, ByVal iFile As String) As IO.FileNotFoundException
        Return New IO.FileNotFoundException("The designer is not installed.", IO.Path.Combine(iPath, iFile))
    End Function

End Class
