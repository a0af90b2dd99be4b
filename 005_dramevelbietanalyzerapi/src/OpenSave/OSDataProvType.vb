Namespace Global.dramevel.bi.et.BExOpenSaveServices

    ''' <summary>Who asks for the open and save services; each of them browses the backend's object tree.</summary>
    Public Enum OSDataProvType
        eServer
        OSDataProvTypeVirtualServer
        BExAddin
    End Enum

End Namespace
