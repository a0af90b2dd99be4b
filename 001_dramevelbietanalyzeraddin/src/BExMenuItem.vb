' Wraps a Windows Forms menu entry so that it carries a command executer, a visibility setting, a
' level and an enable flag. It also gives each entry a process-wide numeric id, and BExMenuId
' falls back to that id when the framework does not provide one.
Option Explicit On
Option Strict On

Imports dramevel.bi.et.analyzer.api

Friend Class BExMenuItem
    Inherits System.Windows.Forms.MenuItem

    Public Enum BExVisibility
        Always = 0
        Never = 1
    End Enum

#Region "Properties"
    Private pCommand As BExThreads.BExExecuter
    Private pEnable As Boolean
    Private pLevel As Integer
    Private pVisibility As BExVisibility
    ''' <summary>
    ''' Shared counter behind every entry's fallback id. It is never reset, so ids keep rising for
    ''' the life of the process.
    ''' </summary>
    Private Shared psLastMenuId As Integer
    ''' <summary>
    ''' The field initializer runs once per instance, before the constructor body. Interlocked makes
    ''' concurrent constructions get distinct ids: the first instance gets 1, the next 2, and so on.
    ''' </summary>
    Private ReadOnly pMenuId As Integer = Threading.Interlocked.Increment(psLastMenuId)

    Public ReadOnly Property Command() As BExThreads.BExExecuter
        Get
            Return pCommand
        End Get
    End Property

    Public Property Level() As Integer
        Get
            Return pLevel
        End Get
        Set(ByVal Value As Integer)
            pLevel = Value
        End Set
    End Property

    Public ReadOnly Property Visibility() As BExVisibility
        Get
            Return pVisibility
        End Get
    End Property

    Public ReadOnly Property VisibilityToString() As String
        Get
            Return VisibilityToString(Visibility)
        End Get
    End Property

    ''' <summary>
    ''' Maps the enum to display text from BExAddInTexts. Any value other than Always or Never, such
    ''' as a cast integer 5, throws instead of returning text.
    ''' </summary>
    Public Shared ReadOnly Property VisibilityToString(ByVal iVisibility As BExVisibility) As String
        Get
            Select Case iVisibility
                Case BExVisibility.Always
                    Return BExAddInTexts.Always
                Case BExVisibility.Never
                    Return BExAddInTexts.Never
                Case Else
                    Throw New Exception("Invalid Visibility: " & iVisibility.ToString)
            End Select
        End Get
    End Property

    Public ReadOnly Property BExMenuId() As Integer
        Get
            ' Mono's Forms gives every entry the MenuID -1: the entry's own id stands in for it.
            If MyBase.MenuID = -1 Then Return pMenuId
            Return CInt(MyBase.MenuID)
        End Get
    End Property
#End Region

#Region "Construction/Destruction"
    Public Sub New(ByVal iCommand As BExThreads.BExExecuter, ByVal iVisibility As BExVisibility, _
        ByVal iText As String, Optional ByVal iLevel As Integer = 0, Optional ByVal iEnable As Boolean = True)

        MyBase.New(iText)

        pCommand = iCommand
        pVisibility = iVisibility
        pEnable = iEnable

    End Sub
#End Region

End Class
