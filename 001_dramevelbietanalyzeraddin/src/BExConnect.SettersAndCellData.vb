' Bridges the add-in's .NET side to Excel: it forwards shape selection, balloon text, colours,
' range values and command bar pictures to macros in the add-in workbook through Application.Run,
' manages the status bar and toolbars, and reads and writes cell data through workbook data
' providers. The three data methods split a "workbook!dataprovider" string, fall back to the
' active workbook when there is no "!", and resolve the workbook through
' BExExcelApplication.BExApplication. They set pIsprecalculating and CurrentlyCalculating to True
' around the provider call and clear both before each normal or "#NV" return. BexGetData also
' keeps the last parsed provider string in pDataproviderCompare, pWorkbookName and pDataprovider
' between calls.
Option Explicit On 

Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports dramevel.BI.Et.Analyzer.API
Imports System.Globalization
Imports System.Windows.Forms

Imports dramevel.bi.et.graphicscore
Imports dramevel.bi.et.analyzer.addin.DesignerTaskPane
Imports System.Threading
Imports dramevel.bi.et.analyzer.api.messaging
Imports System.Runtime.CompilerServices
Imports dramevel.bi.et.Excel

Imports dramevel.bi.et.dialogs.HelperCommon

Partial Public NotInheritable Class BExConnect

    ''' <summary>
    ''' Raised by ProcessClose before Dispose, so handlers run while the object is still intact.
    ''' </summary>
    Public Event BeforeClose As BeforeCloseEventHandler

    ''' <summary>
    ''' Runs the SelectPicture macro with the workbook, sheet and shape names; a COM failure is only
    ''' traced, while any other failure is wrapped as "CriticalProgramError".
    ''' </summary>
    Friend Shared Sub SelectShape(ByVal iWorkbookName As String, _
                                  ByVal iSheetName As String, _
                                  ByVal iShapeName As String)

        Try

            ExcelApplication.Run("BExAnalyzer.xla!SelectPicture", _
                                 iWorkbookName, iSheetName, iShapeName)

        Catch ex As COMException

            BExExcelTraceListener.WriteExceptionToTrace(ex)

            ' After a COM failure the method pauses half a second and then returns normally; the
            ' error never reaches the caller.
            Thread.Sleep(500)

        Catch ex As Exception

            Throw New Exception("CriticalProgramError", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Every argument defaults to an empty string and is passed by position, so omitted labels
    ''' reach the macro as "" rather than being left out.
    ''' </summary>
    Friend Shared Sub SetBalloonText(Optional ByVal iLabel1 As String = "", _
                                     Optional ByVal iLabel2 As String = "", _
                                     Optional ByVal iLabel3 As String = "", _
                                     Optional ByVal iHeading As String = "")
        Try

            ExcelApplication.Run("BExAnalyzer.xla!SetBalloonText", _
                                 iLabel1, iLabel2, iLabel3, iHeading)

        Catch ex As Exception

            Throw New Exception("CriticalProgramError", ex)
            
        End Try

    End Sub

    ''' <summary>
    ''' Any failure, COM or not, is wrapped as "CriticalProgramError".
    ''' </summary>
    Friend Shared Sub SetColor(ByVal iWorkbookName As String, _
                               ByVal iColorIndex As Integer, _
                               ByVal iRGB As Double)

        Try

            ExcelApplication.Run("BExAnalyzer.xla!SetColor", _
                                 iWorkbookName, iColorIndex, iRGB)

        Catch ex As Exception

            Throw New Exception("CriticalProgramError", ex)

        End Try

    End Sub
    ''' <summary>
    ''' Only raises the flag; the data methods below clear it again when their calls finish.
    ''' </summary>
    Public Sub SetPrecalculation()

        pIsprecalculating = True

    End Sub

    Friend Shared Sub SetRange(ByVal iRange As Object, _
                               ByRef iValue As Object)
        Try

            ExcelApplication.Run("BExAnalyzer.xla!SetRange", iRange, iValue)

        Catch ex As Exception

            Throw New Exception("CriticalProgramError", ex)

        End Try

    End Sub
    ''' <summary>
    ''' COM failures while setting the text are traced and swallowed, so status bar output is best
    ''' effort; other exceptions propagate.
    ''' </summary>
    Friend Shared Sub SetStatusBar(ByVal iString As String)

        Try

            ExcelApplication.statusbar = iString

        Catch ex As COMException

            BExExcelTraceListener.WriteExceptionToTrace(ex)

        End Try

    End Sub

    Friend Shared Sub ResetStatusBar()

        Try

            ' Assigning False returns the status bar to Excel's own text instead of showing a
            ' custom string.
            ExcelApplication.Statusbar = False

        Catch ex As COMException

            BExExcelTraceListener.WriteExceptionToTrace(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Only COMException is wrapped as "CriticalProgramError"; other exceptions propagate
    ''' unchanged.
    ''' </summary>
    Friend Shared Sub SetCommandBarButtonPicture(ByVal iCommandBarButton As Object, _
                                                 ByVal iPicture As stdole.IPictureDisp)
        Try

            ExcelApplication.Run("BExAnalyzer.xla!SetCommandBarButtonPicture", _
                                 iCommandBarButton, iPicture)

        Catch ex As COMException

            Throw New Exception("CriticalProgramError", ex)

        End Try

    End Sub
    
    ''' <summary>
    ''' Same wrapping as SetCommandBarButtonPicture: only COMException is converted.
    ''' </summary>
    Friend Shared Sub SetCommandBarButtonMask(ByVal iCommandBarButton As Object, _
                                              ByVal iMask As stdole.IPictureDisp)
        Try
            
            ExcelApplication.Run("BExAnalyzer.xla!SetCommandBarButtonMask", _
                                 iCommandBarButton, iMask)
            
        Catch ex As COMException

            Throw New Exception("CriticalProgramError", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Enumerates the toolbars late bound and deletes the first one whose name matches; if none
    ''' matches, nothing happens.
    ''' </summary>
    Friend Shared Sub DeleteToolbar(ByVal iName As String)

        For Each lToolbar In ExcelApplication.toolbars
            If lToolbar.name = iName Then
                lToolbar.delete()
                ' Leaving right after the delete stops the enumeration from going on over a
                ' collection that has just shrunk.
                Exit For
            End If
        Next lToolbar

    End Sub

    ''' <summary>
    ''' Cuts the name at its last "(", e.g. "Revenue (EUR)" becomes "Revenue " with the trailing
    ''' space kept; names with no "(" or whose only "(" is at index 0 come back unchanged.
    ''' </summary>
    Friend Shared Function ActualDescription(ByVal iName As String) As String

        If iName.LastIndexOf("(") > 0 Then
            Return iName.Substring(0, iName.LastIndexOf("("))
        Else
            Return iName
        End If

    End Function

    Private Function BexGetCellData(ByVal iMemberX As String, _
                                    ByVal iMemberY As String, _
                                    ByVal iDataprovider As String) As Object

        Try

            Dim lWorkbookName As String
            Dim lDataprovider As String
            Dim lWorkbook As Object
            Dim lValue As Object
            Dim lSplitDataprovider() As String

            ' The split limit of 2 cuts at the first "!" only, so "Book1!DP!x" gives workbook
            ' "Book1" and data provider "DP!x".
            If iDataprovider.IndexOf("!"c) <> -1 Then
                lSplitDataprovider = iDataprovider.Split(New Char() {"!"c}, 2)
                lDataprovider = lSplitDataprovider(1)
                lWorkbookName = lSplitDataprovider(0)
            Else
                lDataprovider = iDataprovider
                lWorkbookName = ExcelApplication.ActiveWorkbook.Name
            End If

            pIsprecalculating = True
            CurrentlyCalculating = True

            Dim lStringValue As String
            lWorkbook = BExExcelApplication.BExApplication(lWorkbookName, True)
            lValue = lWorkbook.BExGetCellData(iMemberX, iMemberY, lDataprovider)

            ' With both members given, the provider's value is returned as is; otherwise it is
            ' turned into text below.
            If iMemberX <> "" And iMemberY <> "" Then
                '-- if both dimensions are specified
                '-- the result is returned unchanged
                pIsprecalculating = False
                CurrentlyCalculating = False
                Return lValue
            End If

            ' A Nothing value throws NullReferenceException here, which the handler below turns
            ' into "#NV".
            lStringValue = lValue.ToString

            '-- remove the leading "'", if it is set to prevent a justification later
            If lStringValue.StartsWith("'") Then lStringValue = lStringValue.Remove(0, 1)

            '-- if the result is empty string return ""
            If lStringValue.Length = 0 Then
                pIsprecalculating = False
                CurrentlyCalculating = False
                Return ""

            ElseIf IsNumeric(lStringValue.Chars(0)) Then

                pIsprecalculating = False
                CurrentlyCalculating = False
                Return "'" & lStringValue

            Else

                pIsprecalculating = False
                CurrentlyCalculating = False
                Return lStringValue

            End If

        Catch NullReferenceException As NullReferenceException

            pIsprecalculating = False
            CurrentlyCalculating = False
            Return "#NV"

         Catch dObj As BExApplication.DeleteMe

            pIsprecalculating = False
            CurrentlyCalculating = False
            Return "#NV"

        Catch ex As Exception

            Throw New Exception("BExConnect.BExGetCellData-1:", ex)

        End Try

    End Function

    ''' <summary>
    ''' Returns the grid data for a list of formulas taken from strings or cell-like objects, and
    ''' reparses the provider string only when its trimmed form differs from the cached one.
    ''' </summary>
    Private Function BexGetData(ByVal iDataprovider As String, _
                                ByVal iArray As Object) As Object        

        Try

            Dim lResult As Object
            Dim lArray As System.Collections.ArrayList
            Dim lWorkbook As BExExcelApplication


            '-- decompose the dataprovider if it is new


            If pDataproviderCompare Is Nothing OrElse _
                pDataproviderCompare.Trim() <> iDataprovider.Trim() Then

                pDataproviderCompare = iDataprovider.Trim()

                ' Everything before the last "!" is the workbook and the last segment is the
                ' provider: for "A!B!DP", 6 minus 2 minus 1 gives Substring(0, 3), so workbook
                ' "A!B" and provider "DP".
                If iDataprovider.IndexOf("!"c) <> -1 Then
                    Dim lSplitDataprovider() As String = iDataprovider.Split("!"c)
                    pWorkbookName = iDataprovider.Substring(0, (iDataprovider.Length - lSplitDataprovider(lSplitDataprovider.Length - 1).Length) - 1)
                    pDataprovider = lSplitDataprovider(lSplitDataprovider.Length - 1)
                Else
                    pDataprovider = iDataprovider
                    pWorkbookName = ExcelApplication.ActiveWorkbook.Name
                End If

            End If

            ' Kept outside the cache check so that a provider string without "!" always follows
            ' the currently active workbook, not the one active when the string was first cached.
            If iDataprovider.IndexOf("!"c) = -1 Then pWorkbookName = ExcelApplication.ActiveWorkbook.Name

            '-- handle calculation situations in excel sheets, if excel
            '-- messages process the RowColChanged after BeforeSelectionChage
            '-- the set dirty hint can be performed immediately. So calcualtion 
            '-- situations that lead to an exception can be avoided.
            '-- ex: calculation while copy data
            '-- set hint that Set Dirty (setOlapDirty())hint can be executed

            If Not pSetDirtyHintForCopy AndAlso Not BExExcelApplication.Contains(pWorkbookName) Then
                pSetDirtyHintForCopy = True
            End If

            '-- move formulas into an arraylist
            lArray = New System.Collections.ArrayList

            ' Strings are used directly, objects with an empty or Nothing Value become "SUMME",
            ' and late-bound objects without a Value member fall back to ToString; a Nothing item
            ' throws NullReferenceException, which the outer handler turns into "#NV".
            For Each lItem In iArray

                Dim lFormula As String

                '-- prevent unhandled exceptions if an unexpected object looses its value property

                Try
                    If TypeOf (lItem) Is String Then
                        lFormula = CType(lItem, String)
                    ElseIf lItem.Value Is Nothing OrElse lItem.value.ToString = "" Then
                        lFormula = "SUMME"
                    Else
                        lFormula = lItem.Value.ToString
                    End If
                Catch ex As MissingMemberException
                    If lItem Is Nothing OrElse lItem.ToString() = "" Then
                        lFormula = "SUMME"
                    Else
                        lFormula = lItem.ToString
                    End If
                End Try

                '-- remove the leading "'", if it is set to prevent a justification later
                If lFormula.StartsWith("'") Then lFormula = lFormula.Remove(0, 1)

                lArray.Add(lFormula)

            Next

            pIsprecalculating = True
            CurrentlyCalculating = True            

            ' With no workbook found the result is "#NV" instead of a failed grid call.
            lWorkbook = BExExcelApplication.BExApplication(pWorkbookName)

            If Not lWorkbook Is Nothing Then
                ' The formulas reach GetData as a String array in the order of the input items.
                lResult = lWorkbook.DataProviders(pDataprovider).Result.Grid.GetData(DirectCast(lArray.ToArray(GetType(String)), String()))
            Else
                pIsprecalculating = False
                CurrentlyCalculating = False
                Return "#NV"
            End If
            pIsprecalculating = False
            CurrentlyCalculating = False            
            Return lResult

        Catch ex As NullReferenceException

            pIsprecalculating = False
            CurrentlyCalculating = False
            Trace.WriteLine("BExConect.BExGetData: " & ex.Message & Chr(13) & ex.StackTrace)
            Return "#NV"

        Catch ex As IndexOutOfRangeException

            pIsprecalculating = False
            CurrentlyCalculating = False
            Return "#NV"

        Catch ex As COMException 

            'happens sometimes, so why crash?
            
            pIsprecalculating = False
            CurrentlyCalculating = False

            Trace.WriteLine("BExConnect.BExGetData: " & ex.Message)
            Return "#NV"

        Catch ex As Exception

            Throw New Exception("BExConnect.BExGetData-1", ex)

            End Try

    End Function

    ''' <summary>
    ''' Writes iValue through the provider's grid for the given formula items and returns the
    ''' result, as a Double when it parses as one.
    ''' </summary>
    Private Function BexSetData(ByVal iValue As Double, _
                                ByVal iDataprovider As String, _
                                ByVal iArray As Object) As Object
        Try

            Dim lWorkbookName As String
            Dim lDataprovider As String
            Dim lValue As Object
            Dim lArray As New ArrayList

            ' Workbook and provider are cut at the last "!", like BexGetData, so "A!B!DP" gives
            ' workbook "A!B" and provider "DP".
            If iDataprovider.IndexOf("!") <> -1 Then
                Dim lSplitString() As String = iDataprovider.Split(New Char() {"!"c}, 2)
                lWorkbookName = iDataprovider.Substring(0, iDataprovider.LastIndexOf("!"))
                lDataprovider = iDataprovider.Substring(iDataprovider.LastIndexOf("!") + 1)
            Else
                lDataprovider = iDataprovider
                lWorkbookName = ExcelApplication.ActiveWorkbook.Name
            End If

            ' Unlike BexGetData, empty values get no "SUMME" default and no leading apostrophe is
            ' removed.
            For Each Item In iArray
                Try
                    lArray.Add(Item.value.ToString)
                Catch ex As MissingMemberException
                    lArray.Add(Item.ToString)
                End Try
            Next

            pIsprecalculating = True
            CurrentlyCalculating = True

            lValue = _
                BExExcelApplication.BExApplication(lWorkbookName, True).DataProviders(lDataprovider).Result.Grid.SetData(iValue, lArray.ToArray(GetType(String)))

            pIsprecalculating = False
            CurrentlyCalculating = False

            ' Allowing only a currency symbol against a fresh NumberFormatInfo lets plain digit
            ' strings such as "42" become a Double, while "4.5", "-3" or " 42" fail and are
            ' returned as SetData gave them.
            If Double.TryParse(lValue.ToString, Globalization.NumberStyles.AllowCurrencySymbol, New System.Globalization.NumberFormatInfo, 0) Then
                Return CDbl(lValue)
            Else
                Return lValue
            End If

        Catch ex As BExApplication.DeleteMe

            pIsprecalculating = False
            CurrentlyCalculating = False
            Return "#NV"

        Catch ex As NullReferenceException

            pIsprecalculating = False
            CurrentlyCalculating = False
            Return "#NV"

        Catch ex As IndexOutOfRangeException

            pIsprecalculating = False
            CurrentlyCalculating = False
            Return "#NV"

        Catch ex As ArgumentException

            pIsprecalculating = False
            CurrentlyCalculating = False
            Return "#NV"

        Catch ex As Exception

            Throw New System.Exception("BExConnect.BExSetData", ex)

        End Try

    End Function

    Private Sub HookStatusBar()

        BExStatusBar.Hook()

    End Sub

    ''' <summary>
    ''' Hands the icon name and the active workbook's application object to BExThreads.Process; any
    ''' failure goes to Application_UnhandledException instead of the caller.
    ''' </summary>
    Private Sub IconClicked(ByVal iIconName As String)

        Try

            BExThreads.Process(iIconName, BExExcelApplication.BExApplication(ExcelApplication.ActiveWorkbook.Name, True))
            
        Catch ex As Exception

            Application_UnhandledException(ex)

        End Try

    End Sub

    ''' <summary>
    ''' True only for the six CSV and text formats listed; because Or evaluates every operand,
    ''' FileFormat is read late bound six times.
    ''' </summary>
    Private Function IsFileFormatTextOrCSV(ByVal iWorkbook As Object) As Boolean

        IsFileFormatTextOrCSV = False

        If iWorkbook.FileFormat = BExExcelApplication.ExcelFileFormat.xlCSV Or _
            iWorkbook.FileFormat = BExExcelApplication.ExcelFileFormat.xlCSVMSDOS Or _
            iWorkbook.FileFormat = BExExcelApplication.ExcelFileFormat.xlTextMSDOS Or _
            iWorkbook.FileFormat = BExExcelApplication.ExcelFileFormat.xlTextWindows Or _
            iWorkbook.FileFormat = BExExcelApplication.ExcelFileFormat.xlUnicodeText Or _
            iWorkbook.FileFormat = BExExcelApplication.ExcelFileFormat.xlCurrentPlatformText Then
            IsFileFormatTextOrCSV = True
        End If

    End Function

    ''' <summary>
    ''' The event is raised before Dispose, so subscribers are notified while resources still exist.
    ''' </summary>
    Private Sub ProcessClose()

        RaiseEvent BeforeClose()

        Dispose()

    End Sub

    Private Sub ProcessWorkbookActivate(ByVal iWorkbook As Object)

        RaiseEventWorkbookActivate(iWorkbook)

    End Sub

End Class
