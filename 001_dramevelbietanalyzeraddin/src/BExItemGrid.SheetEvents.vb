' Handles Excel sheet events for a grid item: a right-click handler that decides whether the
' grid's own context menu replaces Excel's, and a change handler that turns edits to grid cells
' into data-provider change-log entries. Both handlers ignore events from other worksheets. They
' map Excel cells to grid positions through pGridClipArea and use DataProvider for online state,
' the result grid and the change log. Screen updating and event raising are switched off around
' sensitive steps and switched back on afterwards. SetDataProvider keeps pChangeLog pointing at
' the current provider's change log.
Option Explicit On

Imports dramevel.bi.et.analyzer.api

Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Partial Public Class BExItemGrid
    Inherits BExExcelItem

#Region "Excel Events"

#Region "Eventhandler"

    ''' <summary>
    ''' Setting eCancel to True suppresses Excel's built-in menu. WorksheetName is read in its own
    ''' Try because it can raise DeleteMe, which means the item is gone. In that case the item
    ''' removes itself from Items unless IsDeleted is already set. Any other failure there cancels
    ''' the menu and leaves the handler.
    ''' </summary>
    Public Sub Sheet_BeforeRightClick(ByVal iSheetName As String, ByVal iRange As Object, ByRef eCancel As Boolean) Handles oBExApplication.SheetBeforeRightClick
        Try
            Try
                If Me.WorksheetName <> iSheetName Then Exit Sub
            Catch ex As BExItem.DeleteMe
                If Me.IsDeleted = False Then
                    Me.Application.Items.Delete(Me.Name)
                End If
                Exit Sub
            Catch ex As Exception
                eCancel = True
                Trace.WriteLine("BExItemGrid.Sheet_BeforeRightClick: " & ex.Message)
                Exit Sub
            End Try
            ' Only in ApplicationMode 1 is screen updating turned off while the menu is prepared.
            ' The final line of the handler turns it back on.
            If Me.Application.Properties.ApplicationMode = 1 Then BExConnect.ExcelApplication.ScreenUpdating = False
            Dim tIsSubSet As Boolean = False
            ' When pOldRangeAddress is set, the click is tested against that stored address
            ' instead of the item's current Range. If iRange is Nothing, tIsSubSet stays False and
            ' Excel shows its normal menu.
            If Not Me.pOldRangeAddress Is Nothing Then
                ' avoid context menu if no dataarea cells is selected
                If Not iRange Is Nothing Then _
                  tIsSubSet = Me.IsSubSet(Me.Range(iSheetName, Me.pOldRangeAddress), iRange)
            Else
                If Not iRange Is Nothing Then _
                  tIsSubSet = Me.IsSubSet(Me.Range, iRange)
            End If
            If tIsSubSet Then
                ' An online provider with unsubmitted variables and an existing server state
                ' swallows the right-click entirely, with no menu of either kind.
                If Not Me.DataProvider Is Nothing AndAlso _
                   Me.DataProvider.Online AndAlso _
                   Not Me.DataProvider.VariableContainer.Submitted AndAlso _
                   Me.Application.ServerStateExists Then
                    eCancel = True
                    BExConnect.ExcelApplication.ScreenUpdating = True
                    Exit Sub
                Else
                    eCancel = True

                    ' These are screen coordinates, passed to the menu as its display position.
                    Dim tX As Integer = System.Windows.Forms.Cursor.Position.X
                    Dim tY As Integer = System.Windows.Forms.Cursor.Position.Y

                    ' Workaround for SP3
                    If BExConnect.ExcelApplication.version >= 15 Then
                        ' On Excel version 15 or later, the clicked range is selected explicitly
                        ' and screen updating is restored before the menu opens.
                        Me.Worksheet.range(iRange.address.ToString).select()
                        BExConnect.ExcelApplication.ScreenUpdating = True
                    End If

                    Dim tContextMenu As New BExItemGridContextMenu(Me)
                    If Me.Application.Properties.ApplicationMode = 1 Then
                        ' eCancel is already True here, so when Navigation is off or there is no
                        ' provider, neither menu appears.
                        If Not Me.Navigation Or Me.DataProvider Is Nothing Then
                            BExConnect.ExcelApplication.ScreenUpdating = True
                            Exit Sub
                        End If
                        ' Mode 1 shows the runtime menu and every other mode shows the design
                        ' menu; both receive all areas of a multi-area selection.
                        If Not iRange Is Nothing Then tContextMenu.ShowContextMenu(iRange.Areas, tX, tY)
                    Else
                        If Not iRange Is Nothing Then tContextMenu.ShowDesignContextMenu(iRange.Areas, tX, tY)
                    End If
                    BExConnect.ExcelApplication.ScreenUpdating = False
                End If
            End If
        Catch ex As Global.System.IndexOutOfRangeException
            Trace.WriteLine("BExItemGrid.Sheet_BeforeRightClick: " & ex.Message)
        Catch ex As BExItem.DeleteMe
            Me.Application.Items.Delete(Me.Name)
        Catch ex As Exception
            BExConnect.Application_UnhandledException(ex)
        End Try
        ' Every path that reaches this point ends with screen updating on, so the switch-off just
        ' before the end of the menu branch is undone here.
        If BExConnect.ExcelApplication.ScreenUpdating = False Then BExConnect.ExcelApplication.ScreenUpdating = True
    End Sub

    ''' <summary>
    ''' Validates edits to the grid's data area cell by cell and records them in the change log. The
    ''' accepted or the previous value is then written back to each edited cell.
    ''' </summary>
    Private Sub Sheet_Change(ByVal iSheetName As String, ByVal iRangeAddress As String) Handles oBExApplication.SheetChanged
        Dim tChangeResult As New BExChangeLog.AddChangeResult
        Dim tCorresponding As Object
        Dim tOldGridValue As Object
        Dim tSingleValue As Double
        Dim tColumn As Integer
        Dim tRow As Integer
        Dim tDataType As Char
        Dim tSheetName As String
        Dim tCoordinates As Point
        Dim tLocalCoordinates As Point
        Dim tOldValue As Object
        Dim tValue As Object
        Dim tGrid As BExGrid
        Dim tIntersectionObject As Object

        ' With an offline provider, no edit reaches the change log, because this branch always
        ' ends in Exit Sub. Edited cells styled BEX_CHANGEABLE_CELL are undone and the user is
        ' told a refresh is required.
        If Me.DataProvider IsNot Nothing AndAlso Not Me.DataProvider.Online Then
            tIntersectionObject = Me.Intersect(Me.Range(iSheetName, iRangeAddress))
            ' An Intersect result that is a Boolean is treated like Nothing: there are no cells to
            ' walk.
            If tIntersectionObject IsNot Nothing AndAlso Not TypeOf tIntersectionObject Is Boolean Then
                For Each cell In tIntersectionObject
                    If String.Equals(cell.Style.Name, BExFormat.BExStyle.BEX_CHANGEABLE_CELL.ToString(), StringComparison.CurrentCultureIgnoreCase) Then
                        Dim tEnableEventsState As Boolean = BExConnect.ExcelApplication.EnableEvents
                        ' Events are disabled so the Undo does not fire this handler again. The
                        ' earlier EnableEvents state is restored afterwards rather than forced to
                        ' True.
                        BExConnect.ExcelApplication.EnableEvents = False
                        Try
                            BExConnect.ExcelApplication.Undo()
                        Catch ex As COMException
                            Trace.WriteLine("BExItemGrid.SheetChange: System.Runtime.InteropServices.COMException" + ex.Message)
                        End Try
                        BExConnect.ExcelApplication.EnableEvents = tEnableEventsState
                        Me.Application.Messages.AddRenderMessage(BExAddInTexts.RefreshRequiredBeforeValueInput)
                        ' The status-bar text depends on the Excel version, and the popup appears
                        ' only if the user setting asks for it. The handler stops after the first
                        ' cell that produced messages.
                        If Me.Application.Messages.Count > 0 Then
                            If BExConnect.ExcelVersion >= 12 Then
                                BExConnect.SetStatusBar(BExAddInTexts.ThereAreMessages)
                            Else
                                BExConnect.SetStatusBar(BExAddInTexts.ThereAreMessageDoubleClickToDisplay)
                            End If
                            BExMenu.UpdateMenuControlDisplayMessages()
                            If BExUserSettings.DisplayMessagesAutomatically Then
                                Dim tFormMessages As New BExMessagePopup(Me.Application.Messages)
                                tFormMessages.ShowDialog()
                            End If
                            Exit Sub
                        End If
                    End If
                Next
            End If
            Exit Sub
        End If

        ' avoid recursive call
        If Me.Formula Then Exit Sub

        ' Changes raised while switching to OLAP mode are ignored.
        If Me.oCurrentlySwitchingToOlapMode = True Then Exit Sub

        '--- No change if scrolling through ITEM with wheel mouse ---------
        If Me.pGridClipArea.RecalcBuffer(False) = False Then Exit Sub

        ' Reading the worksheet name goes through COM and can fail while the sheet is being
        ' renamed. A failure ends the handler quietly.
        Try
            ' it is possible that someone is modifying the sheet name 
            ' while this code is running
            Try
                If Me.Worksheet Is Nothing Then
                    Exit Sub
                End If
                tSheetName = Me.Worksheet.Name
            Catch ex As COMException
                Trace.WriteLine("BExItemGrid.Sheet_Change: " & ex.Message)
                Exit Sub
            End Try
            If iSheetName <> tSheetName Then Exit Sub
            If Me.Range(iSheetName, iRangeAddress) Is Nothing Then Exit Sub
            ' avoid big change array for multiple changes
            If IntersectsWith(Me.pGridClipArea.DataRange, Me.Range(iSheetName, iRangeAddress)) Then
                ' avoid invalid re-entrance
                If Me.DataProvider.Request.State.IsOnline Then
                    ' While the request is online, changes are processed only in INPUTMultiple
                    ' input mode; other modes return without touching the change log.
                    If Me.DataProvider.Request.State.Input <> BExState.BExInputMode.INPUTMultiple Then Exit Sub
                End If

                tIntersectionObject = Me.Intersect(Me.Range(iSheetName, iRangeAddress))

                If tIntersectionObject IsNot Nothing AndAlso Not TypeOf tIntersectionObject Is Boolean Then
                    ' GetCoordinatesInModel takes a 1-based offset inside the clip area. For
                    ' example, with X1 = 3, a cell in column 5 gives 3. The grid and change log
                    ' are 0-based, hence the "- 1" below. tCoordinates is the range position used
                    ' by SetValue.
                    For Each tCorresponding In tIntersectionObject

                        ' change to excel grid coordinates
                        tLocalCoordinates = Me.pGridClipArea.GetCoordinatesInModel(1 + tCorresponding.column - Me.pGridClipArea.X1, 1 + tCorresponding.row - Me.pGridClipArea.Y1)

                        ' last coordinates in range
                        tCoordinates = Me.pGridClipArea.GetCoordinatesInRange(tLocalCoordinates.X, tLocalCoordinates.Y)

                        tGrid = Me.DataProvider.Result.Grid

                        ' The flags are reset for each cell. A dummy cell with a non-positive row
                        ' or column therefore counts as rejected, and its old value is written
                        ' back.
                        tChangeResult.nChangeAdded = False
                        tChangeResult.nValueSyntaxCorrect = False

                        ' do not change smth. if the changed cell is not inputable (e.g. highlighted cell)
                        If tGrid.Inputable(tLocalCoordinates.X - 1, tLocalCoordinates.Y - 1) = True Then

                            tColumn = tGrid.CellColumn(tLocalCoordinates.X - 1, tLocalCoordinates.Y - 1)
                            tRow = tGrid.CellRow(tLocalCoordinates.X - 1, tLocalCoordinates.Y - 1)
                            tDataType = tGrid.ValueType(tLocalCoordinates.X - 1, tLocalCoordinates.Y - 1)
                            tOldValue = Me.DataProvider.ChangeLog.CurrentValue(tLocalCoordinates.X - 1, tLocalCoordinates.Y - 1)

                            ' If the cell value cannot be read, the change-log value is put back
                            ' and the cell is skipped.
                            Try
                                tValue = tCorresponding.Value
                            Catch ex As COMException
                                Trace.WriteLine("BExItemGrid.Sheet_change02: " & ex.Message)
                                tCorresponding.Value = tOldValue
                                Continue For
                            End Try

                            tOldGridValue = Me.DataProvider.Result.Grid.Data(tLocalCoordinates.X - 1, tLocalCoordinates.Y - 1)

                            ' column and row < 0 for dumy row or column in cube items
                            If tColumn > 0 And tRow > 0 Then
                                ' Parsing order: first Double.TryParse with the current culture
                                ' (for example "1,5" gives 1.5 under a comma-decimal culture),
                                ' then Date values as they stand, then ConvertLocalCalc using the
                                ' old value. If that conversion fails, only types "D" and "T" are
                                ' still passed raw to AddChange; others are rejected.
                                Try
                                    Dim tCulture As Global.System.Globalization.CultureInfo
                                    Dim tNumberformat As Global.System.Globalization.NumberFormatInfo
                                    tCulture = Global.System.Threading.Thread.CurrentThread.CurrentCulture
                                    tNumberformat = tCulture.NumberFormat

                                    If Double.TryParse(tCorresponding.value, Globalization.NumberStyles.Float, tNumberformat, tSingleValue) = True Then
                                        tChangeResult = Me.DataProvider.ChangeLog.AddChange(tSingleValue, tOldValue, tOldGridValue, tColumn, tRow, tDataType)
                                        ' The parsed number replaces the raw input only when the
                                        ' change log accepts its syntax, so the cell shows the
                                        ' normalized value.
                                        If tChangeResult.nValueSyntaxCorrect Then tValue = tSingleValue
                                    Else
                                        If Not tCorresponding.value Is Nothing AndAlso TypeOf tCorresponding.value Is Date Then
                                            Try
                                                tChangeResult = Me.DataProvider.ChangeLog.AddChange(tCorresponding.value, tOldValue, tOldGridValue, tColumn, tRow, tDataType)
                                            Catch ex As NullReferenceException
                                                Trace.WriteLine("BExItemGrid.Sheet_change01: " & ex.Message)
                                                ' A NullReferenceException here ends the whole
                                                ' handler, leaving any remaining cells unprocessed.
                                                Exit Sub
                                            End Try
                                        Else
                                            Try
                                                tSingleValue = ConvertLocalCalc(tCorresponding.Value, CStr(tOldValue)) ' convert local
                                                tChangeResult = Me.DataProvider.ChangeLog.AddChange(tSingleValue, tOldValue, tOldGridValue, tColumn, tRow, tDataType)
                                                If tChangeResult.nValueSyntaxCorrect Then tValue = tSingleValue
                                            Catch exWrongSyntax As ConvertToLocalFailed
                                                If Not tDataType = "D" And Not tDataType = "T" Then
                                                    tChangeResult.nValueSyntaxCorrect = False
                                                    tChangeResult.nChangeAdded = False
                                                Else
                                                    tChangeResult = Me.DataProvider.ChangeLog.AddChange(tCorresponding.value, tOldValue, tOldGridValue, tColumn, tRow, tDataType)
                                                End If
                                            End Try
                                        End If
                                    End If
                                Catch ex As COMException
                                    ' A COM failure restores this cell's old value and stops
                                    ' processing of all remaining cells.
                                    SetValue(tCoordinates.X - 1, tCoordinates.Y - 1, tOldValue)
                                    Exit Sub
                                End Try
                            End If

                            ' Accepted values are written back. Rejected ones are replaced by the
                            ' old change-log value, so invalid input does not stay visible. The
                            ' change-log icon is refreshed only while the scrollbar is visible.
                            If tChangeResult.nValueSyntaxCorrect Then
                                SetValue(tCoordinates.X - 1, tCoordinates.Y - 1, tValue)
                                ' update the change log icon
                                If Me.pGridClipArea.isScrollbarVisible Then Me.pGridClipArea.updatedChangeLog(tLocalCoordinates, tValue)
                            Else
                                SetValue(tCoordinates.X - 1, tCoordinates.Y - 1, tOldValue)
                            End If

                        End If

                    Next
                End If
            End If
        Catch ex As Exception
            ' Any other failure is wrapped as "CriticalProgramError" and rethrown to whoever
            ' raised the event.
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

#End Region

#End Region

#Region "Workaround"

#End Region

    ''' <summary>
    ''' After the base class resolves the provider, its ChangeLog is cached in pChangeLog. If no
    ''' provider results, pChangeLog keeps its previous value.
    ''' </summary>
    Protected Overrides Sub SetDataProvider(ByVal iDataProvider As String)
        MyBase.SetDataProvider(iDataProvider)
        If Me.DataProvider IsNot Nothing Then pChangeLog = Me.DataProvider.ChangeLog
    End Sub

End Class
