Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>How the selector shows a value: key, text or both.</summary>
    Public Enum SELTPresentation
        [Default]
        TechnicalName
        Text
        KeyText
        TextKey
    End Enum

End Namespace
