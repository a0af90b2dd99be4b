''' <summary>
''' Excel stand-in: the command bars (menu bar, toolbars, popup menus; the Office part Excel
''' hands on). CommandBars(1) is the worksheet menu bar, whose last entry is the Help menu. An
''' unknown name raises ArgumentException, as the Office library does.
''' </summary>
Public Class CommandBars
    Inherits ExcelCollection(Of CommandBar)

    Private ReadOnly pApplication As Application

    Friend Sub New(ByVal iApplication As Application)
        pApplication = iApplication
        Dim lMenuBar As New CommandBar(Me, "Worksheet Menu Bar", 6)
        Items.Add(lMenuBar)
        lMenuBar.Controls.Add(Type:=10).Caption = "&Help"
    End Sub

    Friend ReadOnly Property Application As Application
        Get
            Return pApplication
        End Get
    End Property

    Protected Overrides Function KeyOf(ByVal iItem As CommandBar) As String
        Return iItem.Name
    End Function

    Protected Overrides Function NotFound(ByVal iIndex As Object) As Exception
        Return New ArgumentException("Value does not fall within the expected range: " & CStr(iIndex))
    End Function

    ''' <summary>A new bar: Position 5 is a popup menu, shown with ShowPopup.</summary>
    Public Function Add(Optional ByVal Name As Object = Nothing, Optional ByVal Position As Object = Nothing, Optional ByVal MenuBar As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBar
        Dim lName As String = If(Name Is Nothing, "Custom " & (Items.Count + 1), CStr(Name))
        If Find(lName) IsNot Nothing Then Throw New ArgumentException("A command bar named " & lName & " exists")
        Dim lBar As New CommandBar(Me, lName, If(Position Is Nothing, 1, CInt(Position)))
        Items.Add(lBar)
        Return lBar
    End Function

    ''' <summary>Every control (in popups too) of the type and tag given; Nothing when none fits.</summary>
    Public Function FindControls(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Tag As Object = Nothing, Optional ByVal Visible As Object = Nothing) As CommandBarControls
        Dim lFound As New CommandBarControls(Nothing)
        For Each lBar In Items
            lFound.Items.AddRange(lBar.AllControls(True).Where(Function(c) Fits(c, Type, Tag)))
        Next
        Return If(lFound.Items.Count = 0, Nothing, lFound)
    End Function

    ''' <summary>The first control of the type and tag given, on the bars themselves or (Recursive) in their popups too.</summary>
    Public Function FindControl(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Tag As Object = Nothing, Optional ByVal Visible As Object = Nothing, Optional ByVal Recursive As Object = Nothing) As CommandBarControl
        For Each lBar In Items
            Dim lControl = lBar.AllControls(Recursive IsNot Nothing AndAlso CBool(Recursive)).FirstOrDefault(Function(c) Fits(c, Type, Tag))
            If lControl IsNot Nothing Then Return lControl
        Next
        Return Nothing
    End Function

    Private Shared Function Fits(ByVal iControl As CommandBarControl, ByVal iType As Object, ByVal iTag As Object) As Boolean
        Return (iType Is Nothing OrElse iControl.Type = CInt(iType)) AndAlso (iTag Is Nothing OrElse iControl.Tag = CStr(iTag))
    End Function
End Class
