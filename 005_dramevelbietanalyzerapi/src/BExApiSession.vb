Imports System.Globalization

''' <summary>
''' Process-wide settings of the engine: the cultures the add-in switches between and the factory
''' through which the engine reaches the add-in's user interface.
''' </summary>
Public NotInheritable Class BExApiSession

    Private Shared psOriginalCultureInfo As CultureInfo = CultureInfo.CurrentCulture
    Private Shared psSpecialCultureInfo As CultureInfo = CultureInfo.CurrentCulture
    Private Shared psUiFactory As IBExUiFactory

    Private Sub New()
    End Sub

    Public Shared Property OriginalCultureInfo() As CultureInfo
        Get
            Return psOriginalCultureInfo
        End Get
        Set(ByVal value As CultureInfo)
            psOriginalCultureInfo = value
        End Set
    End Property

    Public Shared Property SpecialCultureInfo() As CultureInfo
        Get
            Return psSpecialCultureInfo
        End Get
        Set(ByVal value As CultureInfo)
            psSpecialCultureInfo = value
        End Set
    End Property

    Public Shared Property UiFactory() As IBExUiFactory
        Get
            Return psUiFactory
        End Get
        Set(ByVal value As IBExUiFactory)
            psUiFactory = value
        End Set
    End Property

End Class
