''' <summary>The front-end applications of the suite.</summary>
Public Enum BExApps
    eBExAnalyzer
End Enum
