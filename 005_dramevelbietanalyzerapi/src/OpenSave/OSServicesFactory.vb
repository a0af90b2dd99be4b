Namespace Global.dramevel.bi.et.BExOpenSaveServices

    ''' <summary>Hands out the open and save services.</summary>
    Public Class OSServicesFactory

        Public Shared Function GetOpenSaveServicesProvider(ByVal iType As OSDataProvType) As IOSServicesProvider
            Return New OSServicesProvider
        End Function

    End Class

End Namespace
