''' <summary>A named set of cell styles, one for each BExStyle, that a workbook takes its styles from.</summary>
Public Class BExTheme

    ''' <summary>The styles; each SAPBEX name is the same style as the name without the prefix.</summary>
    Public Enum BExStyle
        undefined
        aggData
        aggDataEmph
        aggItem
        chaText
        excBad7
        excBad8
        excBad9
        excCritical4
        excCritical5
        excCritical6
        excGood1
        excGood2
        excGood3
        filterDrill
        filterItem
        filterText
        formats
        headerItem
        headerText
        HLevel0
        HLevel1
        HLevel2
        HLevel3
        stdData
        stdDataEmph
        stdItem
        stdItemX
        title
        resData
        resDataEmph
        unassignedItem
        SAPBEXresItem
        SAPBEXundefined = undefined
        SAPBEXaggData = aggData
        SAPBEXaggDataEmph = aggDataEmph
        SAPBEXaggItem = aggItem
        SAPBEXchaText = chaText
        SAPBEXexcBad7 = excBad7
        SAPBEXexcBad8 = excBad8
        SAPBEXexcBad9 = excBad9
        SAPBEXexcCritical4 = excCritical4
        SAPBEXexcCritical5 = excCritical5
        SAPBEXexcCritical6 = excCritical6
        SAPBEXexcGood1 = excGood1
        SAPBEXexcGood2 = excGood2
        SAPBEXexcGood3 = excGood3
        SAPBEXfilterDrill = filterDrill
        SAPBEXfilterItem = filterItem
        SAPBEXfilterText = filterText
        SAPBEXformats = formats
        SAPBEXheaderItem = headerItem
        SAPBEXheaderText = headerText
        SAPBEXHLevel0 = HLevel0
        SAPBEXHLevel1 = HLevel1
        SAPBEXHLevel2 = HLevel2
        SAPBEXHLevel3 = HLevel3
        SAPBEXstdData = stdData
        SAPBEXstdDataEmph = stdDataEmph
        SAPBEXstdItem = stdItem
        SAPBEXstdItemX = stdItemX
        SAPBEXtitle = title
        SAPBEXresData = resData
        SAPBEXresDataEmph = resDataEmph
    End Enum

    Public Name As String
    ''' <summary>The theme's styles, indexed by BExStyle.</summary>
    Public Styles As BExSemanticStyle()

    ''' <summary>For reading a theme back from its XML form.</summary>
    Public Sub New()
    End Sub

    ''' <summary>A new theme with a default style for each BExStyle.</summary>
    Public Sub New(ByVal iName As String)
        Name = iName
        ReDim Styles(BExStyle.SAPBEXresItem)
        For i As Integer = 0 To Styles.Length - 1
            Styles(i) = New BExSemanticStyle
        Next
    End Sub

End Class
