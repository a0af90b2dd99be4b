' Turns the cells of a BEx result grid into named Excel styles and format rectangles. GetDataStyle
' picks a base style for one data cell from its input mode, summation position and emphasis, and
' lets an SAPBEXexc alert style already recorded for the cell take precedence. GetAlertStyle tests
' the cell value against a list of exception conditions and returns the alert style to apply.
' FillTables groups worksheet ranges per style name, spilling into a second table of address
' strings once a union would grow too long. AddFormats converts entries of either table into
' BExFormat rectangles and also records the SAPBEXexc ones in pNewFormats.
#Region " Imports "

Imports System.Drawing
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api

#End Region

Partial Public Class BExItemGrid
    Inherits BExExcelItem


#Region " Private "

    ''' <summary>
    ''' Add formats to format array
    ''' </summary>
    ''' <param name="iFormats">format array</param>
    ''' <param name="iRange">is it a range</param>
    ''' <param name="iAddresses">adress hashtable</param>
    ''' <remarks></remarks>
    Private Sub AddFormats(ByRef iFormats As ArrayList, ByVal iRange As Boolean, ByVal iAddresses As Hashtable)

        For Each kvp As DictionaryEntry In iAddresses

            Dim addresses() As String

            ' Each entry maps a style name to either an Excel Range (iRange True, the form
            ' FillTables keeps in iAddressesA) or a comma-joined string of addresses (iRange
            ' False, the form it keeps in iAddressesB). Both are split into single area addresses.
            If iRange Then
                addresses = Split(kvp.Value.Address, ",")
            Else
                addresses = Split(kvp.Value, ",")
            End If

            For Each _address As String In addresses

                Dim cellLeftTop As Point
                Dim cellRightBottom As Point

                ' Corners are taken relative to the item range. The bottom-right corner adds the
                ' area's column and row counts minus one, so a one-cell area gives equal corners,
                ' and B2:D3 gives sheet columns 2..4 and rows 2..3 before translation.
                cellLeftTop = GetCoordinatesInItemRange(Worksheet.Range(_address).Column, Worksheet.Range(_address).Row, False)

                cellRightBottom = GetCoordinatesInItemRange(Worksheet.Range(_address).Column + Worksheet.Range(_address).Columns.Count - 1, Worksheet.Range(_address).Row + Worksheet.Range(_address).Rows.Count - 1, False)

                Dim _format As New BExFormat(kvp.Key, "")
                ' Each coordinate is raised by one, the same offset GetDataStyle removes again
                ' with iX - 1 and iY - 1 before reading the grid.
                _format.X1 = cellLeftTop.X + 1
                _format.X2 = cellRightBottom.X + 1
                _format.Y1 = cellLeftTop.Y + 1
                _format.Y2 = cellRightBottom.Y + 1
                iFormats.Add(_format)

                ' Alert styles are also collected in pNewFormats, and the same BExFormat object is
                ' added to both lists.
                If kvp.Key.ToString().StartsWith("SAPBEXexc") Then
                    pNewFormats.Add(_format)
                End If

            Next
        Next


    End Sub

    ''' <summary>
    ''' Fill alert style hashtable
    ''' </summary>
    ''' <param name="iAddressesA">AddressTable A</param>
    ''' <param name="iAddressesB">AddressTable B</param>
    ''' <param name="iAlertStyle">Alert style</param>
    ''' <param name="iRange">Range</param>
    ''' <remarks></remarks>
    Private Sub FillTables(ByRef iAddressesA As Hashtable, ByRef iAddressesB As Hashtable, ByVal iAlertStyle As String, ByVal iRange As Object)
        'pure check writing
        If Not iAddressesA.Contains(iAlertStyle) Then
            ' The first range for a style is stored as the Range object itself, so later calls can
            ' union onto it.
            iAddressesA.Add(iAlertStyle, iRange)
        Else 'if more than one charact on a cell we have to de union'
            If (iAddressesA.Item(iAlertStyle).Address.Length + iRange.Address.length) < 255 Then ' can't handle long adresses! 
                ' The length check adds the two address strings together as an estimate of the
                ' merged address before Union combines the stored range with the new one.
                iAddressesA.Item(iAlertStyle) = BExConnect.ExcelApplication.Union(iAddressesA.Item(iAlertStyle), iRange)
            Else 'adress is at least 255 chars 
                If Not iAddressesB.Contains(iAlertStyle) Then
                    ' When the limit would be passed, the address text gathered so far moves into
                    ' iAddressesB as a string, appended after a comma if an entry already exists.
                    ' iAddressesA then restarts with only the new range.
                    iAddressesB.Add(iAlertStyle, iAddressesA.Item(iAlertStyle).Address.ToString())
                Else
                    iAddressesB.Item(iAlertStyle) = iAddressesB.Item(iAlertStyle) & "," & iAddressesA.Item(iAlertStyle).Address.ToString()
                End If
                iAddressesA.Item(iAlertStyle) = iRange
            End If

        End If


    End Sub

    ''' <summary>
    ''' Get alert Style of a datacell
    ''' </summary>
    ''' <param name="iGridS"> GridS</param>
    ''' <param name="iFacList"> facS</param>
    ''' <param name="iX"> x pos data</param>
    ''' <param name="iY">y pos data</param>
    ''' <param name="iFormats">format array</param>
    ''' <returns>alert style</returns>
    ''' <remarks></remarks>
    Private Function GetAlertStyle(ByVal iGridS As BExDeSer_GridS, ByVal iFacList As ArrayList, ByVal iX As Integer, ByVal iY As Integer, ByVal iFormats As ArrayList) As String
        Dim _filterValue As Boolean = False
        Dim _retVal As String = Nothing

        Dim _low As Object
        Dim _high As Object

        Dim _value As Object

        Dim _reverse As Boolean

        ' The cell value is first turned into a comparable _value: a Date for type D, a signed
        ' count of seconds for type T, and a Decimal otherwise. A value that cannot be converted
        ' yields an empty style.
        Select Case iGridS.VALTYPE
            Case "D"
                Dim _dateToParse As String = iGridS.DATA.Replace("'", "").Trim
                ' The date mask is adapted to .NET custom format syntax by lowering D and Y,
                ' because the exact parse is case sensitive. For example, a mask DD.MM.YYYY
                ' becomes dd.MM.yyyy.
                Dim _format As String = Application.DateMask.Replace("D", "d").Replace("Y", "y")
                'parse date with locale from bex-parameters
                If Not Date.TryParseExact(_dateToParse, _format, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, _value) Then
                    Return String.Empty
                End If
            Case Else
                If Not iGridS.DATA Is String.Empty AndAlso iGridS.VALTYPE = "T" Then
                    If iGridS.DATA.Contains("-") Then
                        _reverse = True
                    End If
                    ' A dash anywhere marks the time as negative. The text is then reversed so
                    ' that seconds and minutes sit at fixed offsets whatever the number of hour
                    ' digits, and each piece is reversed back before conversion. Reversed
                    ' characters 2 and 5 are skipped as separators, so 12:34:56 reverses to
                    ' 65:43:21 and gives 56 + 34*60 + 12*3600 = 45296 seconds.
                    _value = StrReverse(iGridS.DATA.TrimEnd("-").TrimStart("-"))
                    _value = CInt(StrReverse(CStr(_value).Substring(0, 2))) _
                             + CInt(StrReverse(CStr(_value).Substring(3, 2))) * 60 _
                             + CInt(StrReverse(CStr(_value).Substring(6, CStr(_value).Length - 6))) * 3600
                    If _reverse Then
                        _value *= -1
                    End If
                ElseIf IsNumeric(iGridS.DATA) Then
                    _value = CDec(iGridS.DATA)
                Else
                    Return String.Empty
                End If
        End Select


        ' Exception conditions are evaluated in list order, and entries for 1STRUC are skipped.
        ' Bounds are parsed into the same kind as _value, and a failed date parse ends the search
        ' with an empty style.
        For Each _FacS As BExDeSer_Fac In iFacList
            If _FacS.IOBJNM = "1STRUC" Then Continue For
            Select Case iGridS.VALTYPE
                Case "D"
                    If Not _FacS.LOW Is String.Empty Then
                        If Not Date.TryParseExact(_FacS.LOW, "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, _low) Then
                            Return String.Empty
                        End If
                    End If
                    If Not _FacS.HIGH Is String.Empty Then
                        If Not Date.TryParseExact(_FacS.HIGH, "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, _high) Then
                            Return String.Empty
                        End If
                    End If
                Case "T"
                    If Not _FacS.LOW Is String.Empty Then
                        _reverse = False
                        If _FacS.LOW.Contains("-") Then
                            _reverse = True
                        End If
                        ' Bound times carry no separators, so after reversal the pieces sit at
                        ' offsets 0, 2 and 4. For example, 123456 reverses to 654321 and gives 56
                        ' + 34*60 + 12*3600 = 45296, the same scale as the cell value.
                        _low = StrReverse(_FacS.LOW.TrimEnd("-").TrimStart("-"))
                        _low = CInt(StrReverse(CStr(_low).Substring(0, 2))) _
                                 + CInt(StrReverse(CStr(_low).Substring(2, 2))) * 60 _
                                 + CInt(StrReverse(CStr(_low).Substring(4, CStr(_low).Length - 4))) * 3600
                        If _reverse Then
                            _low *= -1
                        End If
                    End If
                    If Not _FacS.HIGH Is String.Empty Then
                        _reverse = False
                        If _FacS.HIGH.Contains("-") Then
                            _reverse = True
                        End If
                        _high = StrReverse(_FacS.HIGH.TrimEnd("-").TrimStart("-"))
                        _high = CInt(StrReverse(CStr(_high).Substring(0, 2))) _
                                 + CInt(StrReverse(CStr(_high).Substring(2, 2))) * 60 _
                                 + CInt(StrReverse(CStr(_high).Substring(4, CStr(_high).Length - 4))) * 3600
                        If _reverse Then
                            _high *= -1
                        End If
                    End If
                Case Else
                    ' A bound that is not numeric is left unparsed, so _low or _high keeps
                    ' whatever it held before this condition.
                    If Not _FacS.LOW Is String.Empty AndAlso IsNumeric(_FacS.LOW) Then
                        _low = CDec(_FacS.LOW)
                    End If
                    If Not _FacS.HIGH Is String.Empty AndAlso IsNumeric(_FacS.HIGH) Then
                        _high = CDec(_FacS.HIGH)
                    End If
            End Select

            ' OPT chooses the comparison. Dates and times compare exactly, while decimals use a
            ' tolerance of 0.000001 on each bound.
            Select Case _FacS.OPT
                Case "BT"
                    Select Case iGridS.VALTYPE
                        Case "D", "T"
                            If _value >= _low And _value <= _high Then
                                _filterValue = True
                            End If
                        Case Else
                            ' For example, BT 10..20 accepts 20.0000005 because the upper bound is
                            ' widened to 20.000001.
                            If _value >= (_low - 0.000001D) And _value <= (_high + 0.000001D) Then
                                _filterValue = True
                            End If
                    End Select


                Case "NB"
                    Select Case iGridS.VALTYPE
                        Case "D", "T"
                            If _value < _low Or _value > _high Then
                                _filterValue = True
                            End If
                        Case Else
                            If _value < (_low - 0.000001D) Or _value > (_high + 0.000001D) Then
                                _filterValue = True
                            End If
                    End Select


                Case "EQ"
                    Select Case iGridS.VALTYPE
                        Case "D", "T"

                            If _value = _low Then
                                _filterValue = True
                            End If
                        Case Else
                            ' EQ on decimals accepts anything within plus or minus 0.000001 of
                            ' LOW, so LOW 5 matches 5.0000009 but not 5.000002.
                            If _value >= (_low - 0.000001D) And _value <= (_low + 0.000001D) Then
                                _filterValue = True
                            End If
                    End Select


                Case "NE"

                    Select Case iGridS.VALTYPE
                        Case "D", "T"

                            If _value <> _low Then
                                _filterValue = True
                            End If
                        Case Else
                            If _value < (_low - 0.000001D) Or _value > (_low + 0.000001D) Then
                                _filterValue = True
                            End If
                    End Select


                Case "GE"

                    Select Case iGridS.VALTYPE
                        Case "D", "T"

                            If _value >= _low Then
                                _filterValue = True
                            End If
                        Case Else
                            If _value >= (_low - 0.000001D) Then
                                _filterValue = True
                            End If
                    End Select


                Case "GT"
                    Select Case iGridS.VALTYPE
                        Case "D", "T"
                            If _value > _low Then
                                _filterValue = True
                            End If

                        Case Else
                            ' GT on decimals needs a gap of at least 0.000001 above LOW. With LOW
                            ' 5, the value 5.0000005 does not match while 5.000001 does.
                            If _value >= (_low + 0.000001D) Then
                                _filterValue = True
                            End If
                    End Select


                Case "LE"
                    Select Case iGridS.VALTYPE
                        Case "D", "T"
                            If _value <= _low Then
                                _filterValue = True
                            End If

                        Case Else
                            If _value <= (_low + 0.000001D) Then
                                _filterValue = True
                            End If
                    End Select


                Case "LT"
                    Select Case iGridS.VALTYPE
                        Case "D", "T"

                            If _value < _low Then
                                _filterValue = True
                            End If
                        Case Else
                            ' LT mirrors GT. With LOW 5, the value 4.999999 matches and 4.9999995
                            ' does not.
                            If _value <= (_low - 0.000001D) Then
                                _filterValue = True
                            End If
                    End Select
            End Select


            ' The strongest alert style already recorded for the cell is fetched on every pass, so
            ' a new match never lowers it.
            _retVal = GetMaxAlertStyle(iX, iY)

            If _filterValue Then
                If Not _retVal Is Nothing AndAlso _retVal.StartsWith("SAPBEXexc") Then
                    ' The last character of an alert style name is read as its level, and the
                    ' existing style is kept when that level is at least ALERTLEVEL. Otherwise the
                    ' BExStyle member numbered 18 plus the level is returned, so level 3 selects
                    ' the member with value 21.
                    If Not CInt(_retVal.Substring(_retVal.Length - 1, 1)) >= CInt(_FacS.ALERTLEVEL) Then
                        Return System.Enum.GetName(GetType(dramevel.bi.et.analyzer.api.BExFormat.BExStyle), 18 + CInt(_FacS.ALERTLEVEL))
                    Else
                        Return _retVal
                    End If
                Else
                    ' Without an existing alert style, the match's own level decides. If no
                    ' condition matches, the loop ends and the function returns Nothing.
                    Return System.Enum.GetName(GetType(dramevel.bi.et.analyzer.api.BExFormat.BExStyle), 18 + CInt(_FacS.ALERTLEVEL))
                End If
            End If

        Next

    End Function

    ''' <summary>
    ''' Get the style of the data cell
    ''' </summary>
    ''' <param name="iX">pos X of the cell</param>
    ''' <param name="iY">pos Y of the cell</param>
    ''' <returns>style name or style name combination</returns>
    ''' <remarks></remarks>
    Private Function GetDataStyle(ByVal iX As Integer, ByVal iY As Integer) As String
        ' Grid indices are 0-based while iX and iY are 1-based, hence the -1 on every grid access.
        Dim _ReadMode As Boolean = DataProvider.Result.Grid.Inputable(iX - 1, iY - 1)
        Dim _cell As BExCell = DataProvider.Result.Grid.Cell(New Point(iX - 1, iY - 1))
        Dim styleName As String = Nothing

        ' Both axis branches apply the same rules. An inputable cell returns excInputReadModeWN at
        ' once and skips the alert check below. Otherwise a summation position picks excSummation
        ' and any other cell picks excData, each with an Emph variant for emphasized cells. An
        ' axis other than COL or ROW leaves styleName Nothing.
        Select Case DataProvider.Request.Dimensions.GetKeyfigureDimension.Axis
            Case BExDimension.BExAxis.COL
                If _ReadMode Then Return BExFormat.BExStyle.excInputReadModeWN.ToString
                If Not DataProvider.Result.Grid.SetXXSumPosition(iX - 1, iY - 1) Then
                    If Not _cell.Emphasis Then
                        styleName = BExFormat.BExStyle.excData.ToString
                    Else
                        styleName = BExFormat.BExStyle.excDataEmph.ToString
                    End If
                Else
                    If Not _cell.Emphasis Then
                        styleName = BExFormat.BExStyle.excSummation.ToString
                    Else
                        styleName = BExFormat.BExStyle.excSummationEmph.ToString
                    End If
                End If
            Case BExDimension.BExAxis.ROW
                If _ReadMode Then Return BExFormat.BExStyle.excInputReadModeWN.ToString
                If Not DataProvider.Result.Grid.SetXXSumPosition(iX - 1, iY - 1) Then
                    If Not _cell.Emphasis Then
                        styleName = BExFormat.BExStyle.excData.ToString
                    Else
                        styleName = BExFormat.BExStyle.excDataEmph.ToString
                    End If
                Else
                    If Not _cell.Emphasis Then
                        styleName = BExFormat.BExStyle.excSummation.ToString
                    Else
                        styleName = BExFormat.BExStyle.excSummationEmph.ToString
                    End If
                End If
        End Select
        ' An SAPBEXexc alert style recorded for the cell overrides the base style, so alerts show
        ' on data and summation cells alike.
        Dim maxStyle As String = GetMaxAlertStyle(iX, iY)
        If Not maxStyle Is Nothing AndAlso maxStyle.StartsWith("SAPBEXexc") Then
            Return maxStyle
        End If
        Return styleName
    End Function

#End Region


End Class
