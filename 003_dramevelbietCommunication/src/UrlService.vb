''' <summary>The web services of the backend that a 3.x command address goes to.</summary>
Public Enum UrlService
    cDefault
End Enum
