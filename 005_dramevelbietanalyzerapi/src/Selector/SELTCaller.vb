Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>Who opens the selector.</summary>
    Public Enum SELTCaller
        SELCRestSelector
        BookMarkManager
    End Enum

End Namespace
