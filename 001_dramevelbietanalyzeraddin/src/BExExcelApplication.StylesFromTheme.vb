' Copies the formatting of the current theme into the named styles of this instance's workbook.
' UpdateStylesFromTheme turns Excel screen updating off and reads the workbook's Styles and Colors
' collections once. It passes them, with each entry of StyleList, to UpdateStyleFromTheme, then
' restores the earlier screen updating setting. For each entry, UpdateStyleFromTheme finds or
' creates the Excel style, writes theme colors into the workbook palette, and sets indent, fill,
' font and the four edge borders. A failure on a single property is swallowed, so the remaining
' properties are still applied.
Option Strict Off
Option Explicit On

Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.util
Imports dramevel.bi.et.analyzer.api
Imports System.Runtime.InteropServices

Partial Public Class BExExcelApplication
	Inherits BExApplication

	''' <summary>
	''' Any exception not caught by the inner blocks stops work on this one style and goes to the
	''' trace, so the caller's loop moves on to the next style.
	''' </summary>
	Private Sub UpdateStyleFromTheme(ByVal iStyle As BExTheme.BExStyle, ByVal iStyles As Object, ByVal iColors As Object)
		Try
			Dim lTheme As BExTheme = BExThemes.Theme(Properties.Theme)
			' When no theme matches Properties.Theme, the workbook style is left as it is.
			If lTheme Is Nothing Then Exit Sub
			Dim style As Object
			Try
				' Indexing a style name that does not exist raises a COMException, and that is
				' what triggers adding a style with that name.
				style = iStyles(StyleName(iStyle))
			Catch ex As COMException
				style = iStyles.add(StyleName(iStyle))
			End Try

			Dim sStyle As BExSemanticStyle
			sStyle = lTheme.Styles(iStyle)

			style.AddIndent = lTheme.Styles(iStyle).Indent

			' Only palette slots 1 to 99 are written; for example, index 5 with back color (255,
			' 0, 0) stores RGB = 255 + 0*256 + 0*65536 = 255 in slot 5.
			If sStyle.ColorIndex > 0 And sStyle.ColorIndex < 100 Then
				iColors(sStyle.ColorIndex) = RGB(sStyle.BackColor.Red, sStyle.BackColor.Green, sStyle.BackColor.Blue)
				If style.Interior.ColorIndex < 1 Then style.Interior.ColorIndex = sStyle.ColorIndex
				Try
					' An IndexOutOfRangeException from passing the color on is ignored, because
					' the workbook palette has already been set above.
					BExConnect.SetColor(WorkbookName, sStyle.ColorIndex, iColors(sStyle.ColorIndex))
				Catch ex As IndexOutOfRangeException
				End Try
			End If

			' This runs whatever the index is, so a zero or negative theme index is still handed
			' to Excel.
			style.Interior.ColorIndex = sStyle.ColorIndex

			style.Font.Name = sStyle.Font.FontName
			style.Font.ColorIndex = sStyle.Font.ColorIndex
			If sStyle.Font.ColorIndex > 0 Then
				iColors(sStyle.Font.ColorIndex) = RGB(sStyle.Font.ForeColor.Red, sStyle.Font.ForeColor.Green, sStyle.Font.ForeColor.Blue)
				style.Font.ColorIndex = sStyle.Font.ColorIndex
				Dim bUseColorIndex As Boolean = False
			End If
			style.Font.Bold = sStyle.Font.Bold
			style.Font.Italic = sStyle.Font.Italic
			Try
				style.Font.Size = sStyle.Font.Size
			Catch ex As COMException
			Catch ex As InvalidCastException
			End Try

			Try
				style.Font.Subscript = sStyle.Font.SubScript
			Catch ex As COMException
			Catch ex As InvalidCastException
			End Try
			Try
				style.Font.Superscript = sStyle.Font.SuperScript
			Catch ex As COMException
			Catch ex As InvalidCastException
			End Try
			Try
				style.Font.Underline = sStyle.Font.UnderlineStyle
			Catch ex As COMException
			Catch ex As InvalidCastException
			End Try

			Try
				' Each border block pairs a theme edge with a Borders index (bottom 9, top 8,
				' right 10, left 7), and a failure skips only that edge.
				If sStyle.BottomBorder.ColorIndex > 0 Then iColors(sStyle.BottomBorder.ColorIndex) = RGB(sStyle.BottomBorder.Red, sStyle.BottomBorder.Green, sStyle.BottomBorder.Blue)
				style.Borders(9).ColorIndex = sStyle.BottomBorder.ColorIndex
				style.Borders(9).Linestyle = sStyle.BottomBorder.Type
			Catch ex As COMException
			Catch ex As InvalidCastException
			End Try
			Try
				If sStyle.TopBorder.ColorIndex > 0 Then iColors(sStyle.TopBorder.ColorIndex) = RGB(sStyle.TopBorder.Red, sStyle.TopBorder.Green, sStyle.TopBorder.Blue)
				style.Borders(8).ColorIndex = sStyle.TopBorder.ColorIndex
				style.Borders(8).Linestyle = sStyle.TopBorder.Type
			Catch ex As COMException
			Catch ex As InvalidCastException
			End Try
			Try
				If sStyle.RightBorder.ColorIndex > 0 Then iColors(sStyle.RightBorder.ColorIndex) = RGB(sStyle.RightBorder.Red, sStyle.RightBorder.Green, sStyle.RightBorder.Blue)
				style.Borders(10).ColorIndex = sStyle.RightBorder.ColorIndex
				style.Borders(10).Linestyle = sStyle.RightBorder.Type
			Catch ex As COMException
			Catch ex As InvalidCastException
			End Try
			Try
				If sStyle.LeftBorder.ColorIndex > 0 Then iColors(sStyle.LeftBorder.ColorIndex) = RGB(sStyle.LeftBorder.Red, sStyle.LeftBorder.Green, sStyle.LeftBorder.Blue)
				style.Borders(7).ColorIndex = sStyle.LeftBorder.ColorIndex
				style.Borders(7).Linestyle = sStyle.LeftBorder.Type
			Catch ex As COMException
			Catch ex As InvalidCastException
			End Try

		Catch ex As Exception
			BExExcelTraceListener.WriteExceptionToTrace(ex)
		End Try
	End Sub

	Private Sub UpdateStylesFromTheme()
		Dim screenupdatingState As Boolean = BExConnect.ExcelApplication.Screenupdating
		BExConnect.ExcelApplication.Screenupdating = False
		Dim lstyle As BExTheme.BExStyle
		Dim lWorkbook As Object = Me.Workbook
		Dim styles As Object = lWorkbook.Styles
		Dim colors As Object = lWorkbook.Colors
		For Each lstyle In StyleList
			UpdateStyleFromTheme(lstyle, styles, colors)
		Next
		' The value saved before the loop is restored instead of True, so a caller that had screen
		' updating off keeps it off.
		BExConnect.ExcelApplication.Screenupdating = screenupdatingState
	End Sub

End Class
