' Handles window messages while the workbook is in design mode, and saves and restores each
' visible sheet's zoom and right-to-left display around work done on sheets.
' WindowProcedureDesignMode acts on messages 515 and 516, using the selected item or the object
' under the pointer, and passes the other messages it gets to the window's original procedure
' found in pWindowList. InitializeAndStoreSheetState must run before RestoreSheetState. It records
' the active sheet name, sets each visible sheet to zoom 100 and left-to-right, and keeps the
' former values in pSheetZoomLevels and pRTLDisplay, keyed by sheet object. RestoreSheetState
' writes those values back for one sheet or all of them, then activates the recorded sheet again.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports dramevel.bi.Columbus3
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.excel
Imports dramevel.bi.et.analyzer.excel.parsers
Imports dramevel.bi.et.analyzer.util
Imports dramevel.bi.ET.Analyzer
Imports dramevel.bi.ET.Analyzer.ExcelAddIn
Imports dramevel.bi.ET.Analyzer.Generated
Imports dramevel.bi.et.Formula
Imports dramevel.bi.et.Formula.Lang
Imports dramevel.bi.et.modellingapi
Imports dramevel.bi.et.toolkit.common
Imports dramevel.bi.et.toolkit.common.Types
Imports dramevel.bi.et.toolkit.control
Imports dramevel.bi.et.toolkit.ui
Imports dramevel.bi.et.util

Partial Public Class BExExcelApplication
	Inherits BExApplication

	'The activsheet before doing some work on some sheets

    'Winproc for Designmode
    '----------------------
	Private Function WindowProcedureDesignMode(ByVal iWindowHandle As Integer, ByVal iMessage As Integer, ByVal iwParam As Integer, ByVal ilParam As Integer) As Integer
		Dim lWindowProc As WindowProcedureTuple
		Dim lCell As Object
		Dim lFound As Boolean

		Try
			' Drops a selection whose item reports IsDeleted, so the first branch never acts on a
			' removed item.
			If Not (pSelectedItem Is Nothing) Then
				If pSelectedItem.IsDeleted Then pSelectedItem = Nothing
			End If

			If Not (pSelectedItem Is Nothing) Then

				Select Case iMessage
					' Message 515 resets the selected shape's rotation and opens its properties
					' dialog. It then clears the selection, so later messages take the unselected
					' branch.
					Case 515
						pSelectedItem.DesignShape.Control.rotation = 0
						pSelectedItem.PropertiesDialog(False)
						pSelectedItem = Nothing
					Case 516
						lCell = BExConnect.RangeFromPoint(Me.Workbook.windows(1))
						If Not (lCell Is Nothing) Then
							Try
								' Reading address works as a probe. If the object under the
								' pointer has no such member, late binding throws
								' MissingMemberException, and the handler below treats the object
								' as a shape.
								Dim lAddress As String = lCell.address
								DesignModeRightClick(lCell)
							Catch e1 As COMException
								Trace.WriteLine("BExApplication.WindowProcedureDesignMode-01: " & e1.Message)
							Catch e2 As MissingMemberException
								Try
									Dim lExcelItem As BExExcelItem
									' Matches the object under the pointer to an item by
									' DesignShape name. The first match wins, and that item's
									' Range, not the shape, goes to DesignModeRightClick.
									For Each lExcelItem In Items
										If lExcelItem.DesignShape.Name = lCell.Name Then
											DesignModeRightClick(lExcelItem.Range)
											pSelectedItem = lExcelItem
											If Not (pSelectedItem.DesignShape Is Nothing) Then
												pSelectedItem.DesignShape.Control.rotation = 0
											End If
											lFound = True
											Exit For
										End If
									Next
									' If no item matched, the selection is cleared.
									If Not (lFound) Then
										pSelectedItem = Nothing
									End If
								Catch e3 As COMException
									Trace.WriteLine("BExApplication.WindowProcedureDesignMode-02: " & e3.Message)
								End Try
							End Try
						End If
					Case Else
						Dim lValue As Object
						lValue = pWindowList.Item(iWindowHandle)
						' A handle missing from pWindowList gets a fresh WindowProcedureTuple, so
						' the cast never runs on Nothing.
						lWindowProc = If((lValue Is Nothing), New WindowProcedureTuple(), DirectCast(lValue, WindowProcedureTuple))
						' Messages 515 and 516 are not forwarded. After handling them the function
						' reaches its end and returns the default 0.
						Return BExWinAPI.CallWindowProc(lWindowProc.OriginalProcedure, iWindowHandle, iMessage, iwParam, ilParam)
				End Select
			Else
				' With no selection, only message 516 is handled. Unlike the branch above, a match
				' here does not reset the shape's rotation.
				Select Case iMessage
					Case 516
						lCell = BExConnect.RangeFromPoint(Me.Workbook.windows(1))
						If Not (lCell Is Nothing) Then
							Try
								Dim lAddress As String = lCell.address
								DesignModeRightClick(lCell)
							Catch e1 As COMException
								Trace.WriteLine("BExApplication.WindowProcedureDesignMode-01: " & e1.Message)
							Catch e2 As MissingMemberException
								Try
									Dim lExcelItem As BExExcelItem
									For Each lExcelItem In Items
										If lExcelItem.DesignShape.Name = lCell.Name Then
											DesignModeRightClick(lExcelItem.Range)
											pSelectedItem = lExcelItem
											lFound = True
											Exit For
										End If
									Next
									If Not (lFound) Then
										pSelectedItem = Nothing
									End If
								Catch e3 As COMException
									Trace.WriteLine("BExApplication.WindowProcedureDesignMode-02: " & e3.Message)
								End Try
							End Try
						End If
					Case Else
						Dim lValue As Object
						lValue = pWindowList.Item(iWindowHandle)
						lWindowProc = If((lValue Is Nothing), New WindowProcedureTuple(), DirectCast(lValue, WindowProcedureTuple))
						Return BExWinAPI.CallWindowProc(lWindowProc.OriginalProcedure, iWindowHandle, iMessage, iwParam, ilParam)
				End Select
			End If

		Catch e As NullReferenceException
			' A NullReferenceException anywhere above is logged, and 0 is returned without
			' forwarding the message.
			BExExcelTraceListener.WriteExceptionToTrace(e)
			Return 0
		End Try
	End Function

    ''' <summary>
    ''' Stores the activesheetname for restoring it prior the actions are performed and initializes
    ''' the hashtables for storing the zoom lvels and right to left display option for each individual sheet
    ''' </summary>
    Public Sub InitializeAndStoreSheetState()
        ' Cleared first, so a failed read leaves an empty name, which RestoreSheetState treats as
        ' nothing to reactivate.
        pStoreActiveSheetName = ""
        Try
            pStoreActiveSheetName = Me.Workbook.Activesheet.Name
        Catch e As COMException
            Trace.WriteLine("BExExcelApplication - InitializeAndStoreSheetState : No activesheet name")
        Catch e As NullReferenceException
            Trace.WriteLine("BExExcelApplication - InitializeAndStoreSheetState : No activesheet name")
        End Try

        ' State is captured only when none is saved. A second call before RestoreSheetState keeps
        ' the values from the first call.
        If pSheetZoomLevels Is Nothing OrElse pRTLDisplay Is Nothing Then
            pSheetZoomLevels = New Hashtable
            pRTLDisplay = New Hashtable

            Dim lSheet As Object
            For Each lSheet In Me.Workbook.Sheets
                If lSheet.visible = cxlSheetVisible Then
                    Try
                        Dim lFromZoom As Long = 100

                        'Selecting the proper sheet to display
                        lSheet.activate()
                        ' Zoom is read from window 1, not from the sheet, so each sheet is
                        ' activated first to make that window show it.
                        lFromZoom = BExConnect.ExcelApplication.Windows(1).Zoom

                        Dim lFromDisplayRTL As Boolean
                        lFromDisplayRTL = lSheet.DisplayRightToLeft

                        ' Only zooms other than 100 are stored. A sheet at 75 is set to 100 and
                        ' stored as 75. A sheet already at 100 gets no entry, and the restore
                        ' skips its zoom.
                        If lFromZoom <> 100 Then
                            BExConnect.ExcelApplication.Windows(1).Zoom = 100
                            pSheetZoomLevels.Add(lSheet, CInt(lFromZoom))
                        End If

                        If lFromDisplayRTL Then
                            lSheet.DisplayRightToLeft = False
                        End If

                        ' RTL is stored for every visible sheet, including False values. An
                        ' exception at any step skips the rest of that sheet, and the loop goes
                        ' on.
                        pRTLDisplay.Add(lSheet, lFromDisplayRTL)
                    Catch ex As Exception

                    End Try
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Without iSheetName, every visible sheet with saved state is restored. The item's
    ''' RangeAddress is saved on entry and written back at the end, so the sheet activations below
    ''' cannot leave it changed.
    ''' </summary>
    Public Sub RestoreSheetState(Optional ByVal iSheetName As String = "", Optional ByRef iItem As BExExcelItem = Nothing)
        Dim iFromRangeAddress As Object = Nothing
        If iItem IsNot Nothing Then iFromRangeAddress = iItem.RangeAddress
        'Restore ZoomLevels and RTL Display Hashtable if non nothing
       
        If pSheetZoomLevels IsNot Nothing Then
            Dim iZoomLvl As Integer
            Dim iSheetRTL As Boolean
            Dim ticSheet As Object
            For Each ticSheet In Me.Workbook.Sheets
                ' A non-empty iSheetName limits the restore to the sheet with that name.
                If iSheetName <> "" AndAlso iSheetName <> ticSheet.Name Then
                    Continue For
                End If

                If ticSheet.visible = cxlSheetVisible Then
                    If pSheetZoomLevels.Contains(ticSheet) Then
                        ' The sheet is activated before the zoom is set, because the zoom goes to
                        ' window 1, which must show that sheet.
                        ticSheet.activate()
                        iZoomLvl = pSheetZoomLevels(ticSheet)

                        Try
                            BExConnect.ExcelApplication.Windows(1).Zoom = iZoomLvl
                        Catch ex As Exception

                        End Try
                        
                    End If

                    ' No Nothing check is needed here, because pRTLDisplay is created and
                    ' discarded together with pSheetZoomLevels.
                    If pRTLDisplay.Contains(ticSheet) Then
                        iSheetRTL = pRTLDisplay(ticSheet)

                        Try
                            If iSheetRTL <> ticSheet.DisplayRightToLeft Then
                                ticSheet.DisplayRightToLeft = iSheetRTL
                            End If
                        Catch ex As Exception

                        End Try

                    End If
                End If
            Next

            ' Only a full restore discards the saved state. A restore of a single sheet keeps it,
            ' so a later call can still restore the other sheets.
            If iSheetName = "" Then
                pSheetZoomLevels.Clear()
                pSheetZoomLevels = Nothing
                pRTLDisplay.Clear()
                pRTLDisplay = Nothing
            End If

        End If

        If pStoreActiveSheetName <> "" Then

            Try
                ' If the recorded sheet is now hidden, the first visible worksheet is activated in
                ' its place. COMException errors from this lookup are only logged.
                If Me.Workbook.Sheets(pStoreActiveSheetName).visible <> cxlSheetVisible Then
                    Dim lSheet As Object
                    For Each lSheet In Me.Workbook.worksheets
                        If lSheet.visible = cxlSheetVisible Then
                            'Selecting the proper sheet to display
                            lSheet.activate()
                            Exit For
                        End If
                    Next
                Else
                    Me.Workbook.Sheets(pStoreActiveSheetName).activate()
                End If
            Catch e As COMException
                Trace.WriteLine("BExExcelApplication - RestoreSheetState : No activesheet name")
            End Try

        End If
        If iItem IsNot Nothing Then
            ' Writes back the RangeAddress captured on entry.
            iItem.RangeAddress = iFromRangeAddress
        End If


    End Sub

End Class
