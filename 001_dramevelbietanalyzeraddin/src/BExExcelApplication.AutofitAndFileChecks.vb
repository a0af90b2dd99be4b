' Provides three helpers for an Excel workbook: one ensures a very hidden repository sheet exists,
' one autofits the ranges of the application's items, and two inspect raw workbook bytes.
' AttachRepositorySheet adds the sheet only when forced and the workbook structure is not
' protected, then hands the active selection back to the previously active sheet. AutofitRanges
' gathers sheet and range pairs from Items, merges them per worksheet with Union, and autofits
' each merged range. The byte checks share no state and can be called in any order.
Imports sap.CA.control
Imports iu = dramevel.bi.et.utils.GlobalConstants
Imports rt = dramevel.bi.et.analyzer.reporting
Imports System.Text
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports CMM = Microsoft.Win32

Partial Public Class BExExcelApplication
    Inherits dramevel.bi.et.analyzer.api.BExApplication

    ''' <summary>
    ''' Returns True once a repository sheet exists and is very hidden. If no sheet exists and
    ''' iForce is False, it returns False without changing the workbook.
    ''' </summary>
    Private Function AttachRepositorySheet(ByVal iForce As Boolean) As Boolean

        Dim lRepositorySheet As Object = RepositorySheet
        Dim lOldActiveSheet As Object = Nothing

        If lRepositorySheet Is Nothing Then
            If Not iForce Then Return False
            Dim lOneMessage As New dramevel.bi.et.Communication.RSR_XLS_RFC.BICS_PROV_MESSAGE
            Dim lMsgT As dramevel.bi.et.Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE = New dramevel.bi.et.Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE
            Dim lWb As Object = Workbook
            ' A protected structure would block Sheets.Add, so it returns False after warning the
            ' user. During precalculation the warning only goes to the trace, because no dialog
            ' may be shown then.
            If (lWb.ProtectStructure) Then
                lOneMessage.Msgid = ""
                lOneMessage.Msgno = ""
                lOneMessage.Msgty = "W"
                lMsgT.Add(lOneMessage)
                lOneMessage.Text = BExAddInTexts.TheWorkbookStructureIsProtectedWorkbookCannotBeUsedInDesignMode
                Dim lMessages As New api.BExMessages(lMsgT)
                Dim lMp As New BExMessagePopup(lMessages)
                If BExConnect.IsPrecalculating Then
                    Trace.WriteLine(BExAddInTexts.TheWorkbookStructureIsProtectedWorkbookCannotBeUsedInDesignMode)
                Else
                    lMp.ShowDialog()
                End If
                Return False
            End If

            Try
                ' Sheets.Add activates the new sheet, so the current sheet is kept here and
                ' reactivated below.
                lOldActiveSheet = Workbook.activesheet
            Catch e As NullReferenceException
            Catch e As COMException
            End Try
            lRepositorySheet = Workbook.Sheets.Add
            Try
                ' A naming failure is ignored, and the sheet is kept under Excel's default name.
                lRepositorySheet.Name = cRepositorySheet
            Catch e As Exception
            End Try
            lRepositorySheet.Visible = Visibility.VeryHidden
        End If

        ' An existing repository sheet may have been unhidden, so its visibility is forced back to
        ' very hidden.
        If lRepositorySheet.Visible <> Visibility.VeryHidden Then
            lRepositorySheet.Visible = Visibility.VeryHidden
        End If
        Try
            If Not (lOldActiveSheet Is Nothing) Then
                lOldActiveSheet.activate()
            End If
        Catch lComEx As COMException
            BExExcelTraceListener.WriteExceptionToTrace(lComEx)
        End Try

        Return True

    End Function

    Private Sub AutofitRanges()

        Try
            Dim lExcelItem As BExExcelItem
            Dim lSheets As New ArrayList
            Dim lName As String
            Dim lSheetAddr As SheetAddress = Nothing
            ' Only items with autofit enabled contribute. An explicit AutofitRangeAddress wins
            ' over the item's own range address.
            For Each lExcelItem In Items
                lSheetAddr.WorksheetName = lExcelItem.Worksheet.Name
                If lExcelItem.AutoFitEnabled Then
                    If lExcelItem.AutofitRangeAddress = "" Then
                        Try
                            lSheetAddr.RangeAddress = lExcelItem.Range.Address
                        Catch lComEx As COMException
                        Catch lNrEx As NullReferenceException
                        End Try
                    Else
                        lSheetAddr.RangeAddress = lExcelItem.AutofitRangeAddress
                    End If
                    lSheets.Add(lSheetAddr)
                End If
            Next

            Dim lWorksheet As Object
            For Each lWorksheet In Workbook.Sheets
                lName = lWorksheet.Name
                Dim lRange As String = ""
                Dim lCombinedRange As Object = Nothing
                For Each lSheetAddress As SheetAddress In lSheets
                    If lSheetAddress.WorksheetName = lName Then
                        ' Quoting the sheet name keeps names with spaces valid in the address, for
                        ' example 'Sales Q1'!A1:C10.
                        Dim lExcelRange As Object = BExConnect.ExcelApplication.Range("'" & lSheetAddress.WorksheetName & "'!" & lSheetAddress.RangeAddress)
                        ' On the first match the range is seeded and then united with itself,
                        ' which leaves it unchanged.
                        If lCombinedRange Is Nothing Then lCombinedRange = lExcelRange
                        lCombinedRange = BExConnect.ExcelApplication.Union(lCombinedRange, lExcelRange)
                    End If
                Next
                If Not lCombinedRange Is Nothing Then
                    lRange = lCombinedRange.Address
                End If
                If lRange.Length > 1 Then
                    ' A leading list separator would make the address invalid, so it is stripped
                    ' before the Range call.
                    If lRange.StartsWith(BExConnect.ListSeparator) Then
                        lRange = lRange.Substring(1)
                    End If

                    Try
                        lWorksheet.Range(lRange).Columns.AutoFit()
                        lWorksheet.Range(lRange).Rows.AutoFit()
                    Catch lComEx As COMException
                        Trace.WriteLine("BexExcelApplication.AutofitRanges -> Exception " + lComEx.StackTrace)
                    Catch lNrEx As NullReferenceException
                        Trace.WriteLine("BexExcelApplication.AutofitRanges -> Exception " + lNrEx.StackTrace)
                    End Try
                End If
            Next
        Catch lComEx As COMException
            Trace.WriteLine("ComException in AutofitRanges of BexExcelApplication")
        Catch ex As Exception
            ' COM failures are only traced, but any other error is wrapped and rethrown as a
            ' critical error.
            Throw New Exception("CriticalProgramError", ex)
        End Try

    End Sub

    Private Shared Function IsExcelBinaryWorkBook(ByRef iByte() As Byte) As Boolean

        Dim lIsExcelWorkbook As Boolean = False
        Dim i As Integer
        ' The loop stops at Length - 12 so that i + 11 stays in bounds. Input shorter than 12
        ' bytes skips the loop and returns False.
        For i = 0 To iByte.Length - 12
            If iByte(i) = Asc("w"c) AndAlso _
               iByte(i + 1) = Asc("o"c) AndAlso _
               iByte(i + 2) = Asc("r"c) AndAlso _
               iByte(i + 3) = Asc("k"c) AndAlso _
               iByte(i + 4) = Asc("b"c) AndAlso _
               iByte(i + 5) = Asc("o"c) AndAlso _
               iByte(i + 6) = Asc("o"c) AndAlso _
               iByte(i + 7) = Asc("k"c) Then

                If iByte(i + 8) = Asc("."c) AndAlso _
                   iByte(i + 9) = Asc("b"c) AndAlso _
                   iByte(i + 10) = Asc("i"c) AndAlso _
                   iByte(i + 11) = Asc("n"c) Then

                    lIsExcelWorkbook = True
                End If
                ' The scan stops at the first "workbook" found, even if ".bin" does not follow it.
                Exit For
            End If
        Next
        Return lIsExcelWorkbook

    End Function

    Private Shared Function IsFileCompressed(ByRef iByte() As Byte) As Boolean

        ' Null input or input under four bytes cannot hold the signature, so it is treated as not
        ' compressed.
        If iByte Is Nothing OrElse iByte.Length < 4 Then
            Return False
        End If
        Dim lPKSignature As New StringBuilder(4)
        Dim i As Integer = 0
        Do
            ' Each of bytes 0 to 3 becomes one character, and the resulting four-character string
            ' is compared with cPKMagicHeader.
            lPKSignature.Append(ChrW(iByte(i)))
            i += 1
        Loop Until i > 3
        Dim CurrentBufferSignature As String = lPKSignature.ToString
        If cPKMagicHeader = CurrentBufferSignature Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
