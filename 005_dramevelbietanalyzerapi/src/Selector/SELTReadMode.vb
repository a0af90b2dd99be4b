Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>Which values the selector reads (kept with the selection object; the selector lists the characteristic's master data or hierarchy).</summary>
    Public Enum SELTReadMode
        [Default]
        AllAttributes
        AttributesNoHiers
        DirectAttributes
        LevelNonStrict
        NavAttr
        OneLevel
    End Enum

End Namespace
