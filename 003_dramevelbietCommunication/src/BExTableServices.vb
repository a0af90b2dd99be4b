' Moves RZX0 row tables between in-memory collections and other forms: HTML pages, fixed-width
' debug text, XML files through DataSet, and tab-separated text files. It can also build a hash
' index keyed by one column. Everything works by reflection. Each row type's public instance
' properties come from GetProperties and are matched by name against XML columns, text header
' tokens, and sort or index column names, so a column's position is its index in that array.
' GetStructureType and TableCreate map table type names to row types and to new tables, which
' callers pass on to TableOutput, CreateHashIndex and the readers. The readers fill a
' caller-supplied table, and TablesToXML sorts each BExTable in place before writing it.
Imports System.IO
Imports System.Reflection

Public Class BExTableServices
    ''' <summary>
    ''' Fixed folder used by the TableFromXML and TableToXML overloads that take no path.
    ''' </summary>
    Public Const FilePath As String = "P:\dev\dramevel.bi.et.QueryDesigner\_Test"
    ''' <summary>
    ''' Changeable default folder, starting at FilePath, used only by the TablesToXML overload
    ''' without a path; changing it does not affect the FilePath-based overloads.
    ''' </summary>
    Public Shared DefaultPath As String = FilePath
    ''' <summary>
    ''' Reads or writes the property of an RSZ_X_ELTPRIO at position iIndex of
    ''' mPropertyInfosRSZ_X_ELTPRIO, so iIndex is an array position, not a name. An index outside
    ''' the array throws, and the getter throws when the property holds Nothing because ToString is
    ''' called on it.
    ''' </summary>
    Shared Property SapStructureItem(ByVal isStructure As RZX0.RSZ_X_ELTPRIO, ByVal iIndex As Integer) As String
        Get
            SapStructureItem = mPropertyInfosRSZ_X_ELTPRIO(iIndex).GetValue(isStructure, Nothing).ToString
        End Get
        Set(ByVal iValue As String)
            mPropertyInfosRSZ_X_ELTPRIO(iIndex).SetValue(isStructure, iValue, Nothing)
        End Set
    End Property
    ''' <summary>
    ''' Same access for RSZ_X_ELTPRIO_2 through its own cached array; the static type of isStructure
    ''' picks the overload.
    ''' </summary>
    Shared Property SapStructureItem(ByVal isStructure As RZX0.RSZ_X_ELTPRIO_2, ByVal iIndex As Integer) As String
        Get
            SapStructureItem = mPropertyInfosRSZ_X_ELTPRIO_2(iIndex).GetValue(isStructure, Nothing).ToString
        End Get
        Set(ByVal iValue As String)
            mPropertyInfosRSZ_X_ELTPRIO_2(iIndex).SetValue(isStructure, iValue, Nothing)
        End Set
    End Property
    ''' <summary>
    ''' Every character in this set counts as a field boundary, not only the tab. A text field
    ''' containing the other character is therefore split at it.
    ''' </summary>
    Shared mcSeparator() As Char = {ControlChars.Tab, ChrW(&H900)}

    ''' <summary>
    ''' Property arrays are cached once when the class is initialised; SapStructureItem indexes into
    ''' them, so their order must match the positions callers pass.
    ''' </summary>
    Shared mPropertyInfosRSZ_X_ELTPRIO() As PropertyInfo = GetType(RZX0.RSZ_X_ELTPRIO).GetProperties(BindingFlags.Public Or BindingFlags.Instance)
    Shared mPropertyInfosRSZ_X_ELTPRIO_2() As PropertyInfo = GetType(RZX0.RSZ_X_ELTPRIO_2).GetProperties(BindingFlags.Public Or BindingFlags.Instance)

    ''' <summary>
    ''' Writes one table as a full HTML page to Export.html in the application's base directory,
    ''' replacing any file there, and returns that path. A Nothing table returns Nothing without
    ''' touching the file.
    ''' </summary>
    Public Shared Function Table2HTML(ByVal itTable As System.Collections.CollectionBase, Optional ByVal iHeaderText As String = "") As String
        Dim lFileName As String
        If itTable Is Nothing Then Return Nothing
        lFileName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Export.html")

        Dim objWriter As StreamWriter = File.CreateText(lFileName)
        Try
            objWriter.WriteLine(Table2HTML_GetHeader())
            objWriter.WriteLine(Table2HTML_int(itTable))
            objWriter.WriteLine("<br><br>")
            objWriter.WriteLine(Table2HTML_GetFooter(iHeaderText))
        Finally
            ' Closing in Finally releases the file even when reflection on a row throws inside
            ' Table2HTML_int.
            objWriter.Close()
        End Try
        lFileName = Replace(lFileName, "'", "\""")
        Return lFileName
    End Function

    ''' <summary>
    ''' puts a Hashtable of BExTables to HTML (called by BExTable.WriteHTML)
    ''' </summary>
    ''' <param name="iTables">Hashtable of BEx-tables. Key is {BExTable}.TableName, value is BExTable.</param>
    ''' <returns>full name of resulting file</returns>
    Public Shared Function Table2HTML(ByVal iTables As Hashtable, Optional ByVal iHeaderText As String = "") As String
        If iTables Is Nothing Then Return Nothing
        ' Output goes to a bw folder under the temporary path; File.CreateText does not create
        ' folders, so that folder must already exist or a DirectoryNotFoundException follows.
        Dim lFileName As String = Path.Combine(Path.GetTempPath, "bw")
        lFileName = Path.Combine(lFileName, "Export.html")

        Dim lDE As DictionaryEntry
        Dim objWriter As StreamWriter = File.CreateText(lFileName)
        Try
            objWriter.WriteLine(Table2HTML_GetHeader())
            ' Hashtable enumeration order is not defined, so tables appear on the page in no fixed
            ' order; each table gets its key as a caption.
            For Each lDE In iTables ' as Hashtable
                ' Entries whose value is not a list are skipped; a listed value is then cast to
                ' CollectionBase, so it must derive from it.
                If TypeOf lDE.Value Is System.Collections.IList Then
                    Dim lCollection As System.Collections.CollectionBase = lDE.Value
                    Dim lTableName As String = lDE.Key.ToString
                    objWriter.WriteLine(Table2HTML_int(lCollection, lTableName))
                End If
            Next
            objWriter.WriteLine(Table2HTML_GetFooter(iHeaderText))
        Finally
            objWriter.Close()
        End Try
        lFileName = Replace(lFileName, "'", "\""")
        Return lFileName
    End Function

    ''' <summary>
    ''' Accepts any collection whose items are DictionaryEntry, such as a SortedList, copies it into
    ''' a Hashtable and hands it to the Hashtable overload; any order the source had is lost in the
    ''' copy.
    ''' </summary>
    Public Shared Function Table2HTML(ByVal iCollection As System.Collections.ICollection, Optional ByVal iHeaderText As String = "") As String

        Dim lTables As New Hashtable
        Dim lTableName As String = ""
        Dim lHTMLName As String = ""
        For Each lDE As DictionaryEntry In iCollection ' as Hashtable
            lTables.Add(lDE.Key, lDE.Value)
        Next
        ' An empty collection writes no file and returns the empty string rather than Nothing.
        If lTables.Count > 0 Then
            lHTMLName = Table2HTML(lTables, iHeaderText)
        End If
        Return lHTMLName
    End Function

    ''' <summary>
    ''' Builds the document start with an embedded stylesheet that defines the lightrow and darkrow
    ''' stripe classes and the description caption class used by Table2HTML_int.
    ''' Table2HTML_GetFooter closes the body and font tags opened here, so the two must be written
    ''' as a pair.
    ''' </summary>
    Private Shared Function Table2HTML_GetHeader() As String
        Dim lReturn As String

#Region "HTML-Style"
        lReturn = "<HTML>" & ControlChars.NewLine
        lReturn &= "<HEAD>" & ControlChars.NewLine
        lReturn &= "<STYLE TYPE=""Text/css"">" & ControlChars.NewLine
        lReturn &= "<!--" & ControlChars.NewLine
        lReturn &= "body {font-family:tahoma,helvetica,sans-serif; font-size:70%; color:#333333; background-color:#FFFFFF}" & ControlChars.NewLine
        lReturn &= "td {font-size:70%; white-space:nowrap; vertical-align:top;" & ControlChars.NewLine
        lReturn &= "    padding-top:2px; padding-bottom:2px; padding-right:4px; padding-left:4px}" & ControlChars.NewLine
        lReturn &= "th {font-size:70%; color:#FFFFFF;" & ControlChars.NewLine
        lReturn &= "    padding-top:3px; padding-bottom:3px; padding-right:4px; padding-left:4px;" & ControlChars.NewLine
        lReturn &= "    font-weight:bold; text-align:middle; background-color:#336699;" & ControlChars.NewLine
        lReturn &= "    Border-right: #FFFFFF 1px solid}" & ControlChars.NewLine
        lReturn &= ".darkrow {color:#333333; background-color:#C8E3FF}" & ControlChars.NewLine
        lReturn &= ".lightrow {color:#333333; background-color:#E3F1FF}" & ControlChars.NewLine
        lReturn &= ".title {color:#336699; font-size:180%; white-space:nowrap}" & ControlChars.NewLine
        lReturn &= ".description {color:#336699; font-size:120%; font-weight:bold}" & ControlChars.NewLine
        lReturn &= "-->" & ControlChars.NewLine
        lReturn &= "</STYLE>"
        lReturn &= "</HEAD>" & ControlChars.NewLine
        lReturn &= "<BODY><font size='1' face='Verdana'>" & ControlChars.NewLine
#End Region
        Return lReturn
    End Function

    ''' <summary>
    ''' Ends the page with the caller's text, then the current time as day.month.year with minutes
    ''' and seconds separated by a dot, then the closing tags.
    ''' </summary>
    Private Shared Function Table2HTML_GetFooter(ByVal iHeaderText As String) As String
        Dim lReturn As String

        lReturn = iHeaderText & "<br>" & Format(Now, "dd.MM.yyyy HH:mm.ss") & ControlChars.NewLine
        lReturn &= "</font></BODY>" & ControlChars.NewLine
        lReturn &= "</HTML>" & ControlChars.NewLine
        Return lReturn
    End Function

    ''' <summary>
    ''' Renders one collection as an HTML table. The header row comes from the public instance
    ''' property names of the first row's runtime type, while every row contributes one cell per
    ''' property of its own type, so mixed row types give rows of different lengths.
    ''' </summary>
    Private Shared Function Table2HTML_int(ByVal itTable As System.Collections.CollectionBase, Optional ByVal iTableName As String = Nothing) As String
        Dim lHTML As String = ""
        Dim lHTMLHeader As String
        Dim lValue As String = ""
        Dim lCurrentRow As Object
        Dim lPropertyInfo As PropertyInfo
        Dim lValueO As Object
        Dim lRowCounter As Integer
        Dim lHTMLRows As String = ""

        ' Comparing a String with Nothing in VB treats Nothing as the empty string, so an empty
        ' name also omits the caption. A named, empty table returns only its caption plus " is
        ' empty." and no table markup.
        If iTableName <> Nothing Then
            lHTML = "<span class=description>" & iTableName
            If itTable.Count = 0 Then
                lHTML &= " is empty.</span></p>" : Return lHTML
            End If
            lHTML &= "</span>"
        End If

        lHTML &= "<TABLE cellspacing=0 border=1 bordercolor='#FFFFFF' style='border-collapse: collapse'>" & ControlChars.NewLine
        lHTMLHeader = "<TR><TH nowrap>"
        For Each lCurrentRow In itTable
            ' lRowCounter starts at 0, so the first row evaluates (0 - 1) Mod 2 = -1 and gets
            ' darkrow, the second gets 0 Mod 2 = 0 and lightrow, alternating from there.
            lHTMLRows &= "<TR" & IIf((lRowCounter - 1) Mod 2 = 0, " class=lightrow", " class=darkrow").ToString & ">"
            For Each lPropertyInfo In lCurrentRow.GetType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                ' Header cells are collected only while reading the first row; each name is
                ' followed by the opener of the next cell, which leaves one dangling "</TH><TH
                ' nowrap>" at the end.
                If lRowCounter = 0 Then
                    lHTMLHeader &= lPropertyInfo.Name & "</TH><TH nowrap>"
                End If
                lValueO = lPropertyInfo.GetValue(lCurrentRow, Nothing)
                If Not lValueO Is Nothing Then
                    lValue = lValueO.ToString
                    ' Only CR LF pairs become <br>; a lone line feed stays in the text.
                    lValue = lValue.Replace(ControlChars.NewLine, "<br>")
                Else
                    lValue = Nothing
                End If
                ' Trim(...) = Nothing is true for Nothing and for whitespace-only text. Both
                ' become &nbsp; so the cell keeps its height.
                lHTMLRows &= "<TD nowrap>" & IIf(Trim(lValue) = Nothing, "&nbsp;", lValue).ToString & "</TD>"
            Next
            lHTMLRows &= "</TR>" & ControlChars.NewLine

            lRowCounter += 1
        Next

        ' The 16 characters removed are exactly the trailing "</TH><TH nowrap>" (5 plus 11). With
        ' no rows the header is just "<TR><TH nowrap>" (15 characters), Math.Max turns 15 - 16 =
        ' -1 into 0, and only "</TH></TR>" remains.
        lHTMLHeader = Microsoft.VisualBasic.Left(lHTMLHeader, Math.Max(0, Len(lHTMLHeader) - 16)) & "</TH></TR>" & ControlChars.NewLine
        lHTML &= lHTMLHeader
        lHTML = lHTML & lHTMLRows & ControlChars.NewLine & "</TABLE><br><br>"

        Return lHTML
    End Function

    ''' <summary>
    ''' Dumps each table of the Hashtable to the debug output, skipping tables whose type name
    ''' GetStructureType does not know; each value must be a CollectionBase.
    ''' </summary>
    Public Shared Sub TablesOutput(ByVal iTables As Hashtable)
        Dim lStructureType As System.Type = Nothing
        Dim lDE As DictionaryEntry
        Dim lTable As System.Collections.CollectionBase
        Dim lHashEnum As IDictionaryEnumerator = iTables.GetEnumerator
        While lHashEnum.MoveNext
            lDE = lHashEnum.Current
            lTable = lDE.Value
            lStructureType = GetStructureType(lTable)
            If lStructureType IsNot Nothing Then
                TableOutput(lTable, lStructureType)
            End If
        End While
    End Sub
    ''' <summary>
    ''' Works like the Hashtable overload, but because a SortedList enumerates by key, the dumps
    ''' come out in key order.
    ''' </summary>
    Public Shared Sub TablesOutput(ByVal iTables As SortedList)
        Dim lStructureType As System.Type = Nothing
        Dim lDE As DictionaryEntry
        Dim lTable As System.Collections.CollectionBase
        Dim lHashEnum As IDictionaryEnumerator = iTables.GetEnumerator()
        While lHashEnum.MoveNext
            lDE = lHashEnum.Current
            lTable = lDE.Value
            lStructureType = GetStructureType(lTable)
            If lStructureType IsNot Nothing Then
                TableOutput(lTable, lStructureType)
            End If
        End While
    End Sub
    ''' <summary>
    ''' Maps a table by its runtime type name alone, without namespace, to the row type it holds. An
    ''' unknown name returns Nothing and only breaks into the debugger when one is attached.
    ''' </summary>
    Public Shared Function GetStructureType(ByVal itTable As System.Collections.CollectionBase) As System.Type
        Dim lStructureType As System.Type = Nothing
        Dim lTName As String = itTable.GetType.Name
        Select Case lTName
            Case "RSZ_X_ELTDIRTable" : lStructureType = GetType(RZX0.RSZ_X_ELTDIR)
            Case "RSZ_X_ELTPROPTable" : lStructureType = GetType(RZX0.RSZ_X_ELTPROP)
            Case "RSZ_X_ELTPRIOTable" : lStructureType = GetType(RZX0.RSZ_X_ELTPRIO)
            Case "RSZ_X_ELTATTRTable" : lStructureType = GetType(RZX0.RSZ_X_ELTATTR)
            Case "RSZ_X_ELTXREFTable" : lStructureType = GetType(RZX0.RSZ_X_ELTXREF)
            Case "RSZ_X_COMPDIRTable" : lStructureType = GetType(RZX0.RSZ_X_COMPDIR)
            Case "RSZ_X_COMPICTable" : lStructureType = GetType(RZX0.RSZ_X_COMPIC)
            Case "RSZ_X_SELECTTable" : lStructureType = GetType(RZX0.RSZ_X_SELECT)
            Case "RSZ_X_RANGETable" : lStructureType = GetType(RZX0.RSZ_X_RANGE)
            Case "RSZ_X_CALCTable" : lStructureType = GetType(RZX0.RSZ_X_CALC)
            Case "RSZ_X_VARTable" : lStructureType = GetType(RZX0.RSZ_X_VAR)
            Case "RSZ_X_CELTable" : lStructureType = GetType(RZX0.RSZ_X_CEL)
            Case "RSZ_X_UID_SERVERTable" : lStructureType = GetType(RZX0.RSZ_X_UID_SERVER)
            Case "RSZ_X_ELTTXT_UITable" : lStructureType = GetType(RZX0.RSZ_X_ELTTXT_UI)
            Case "RSZ_X_ELTPRIO_2Table" : lStructureType = GetType(RZX0.RSZ_X_ELTPRIO_2)
            Case "RSZ_X_HIER_INFOTable" : lStructureType = GetType(RZX0.RSZ_X_HIER_INFO)
            Case Else
                If Debugger.IsAttached Then Debugger.Break()
        End Select
        Return lStructureType
    End Function
    ''' <summary>
    ''' Ausgabe einer Table in die Console.Debug
    ''' </summary>
    Public Shared Sub TableOutput(ByVal itTable As System.Collections.CollectionBase, ByVal iStructureType As System.Type)
        ' The writer starts as Nothing and is passed ByRef, so the called overload creates it and
        ' hands it back before ToString is read here.
        Dim lTextWriter As System.IO.StringWriter = Nothing
        TableOutput(itTable, lTextWriter, iStructureType)
        System.Diagnostics.Debug.Write(lTextWriter.ToString)
    End Sub
    ''' <summary>
    ''' Ausgabe einer Table
    ''' </summary>
    ''' <param name="iStructureType">.bw.Shared.RZZX.RSZ_X_ELTXREF</param>
    Public Shared Sub TableOutput(ByVal itTable As System.Collections.CollectionBase, ByRef cTextWriter As StringWriter, ByVal iStructureType As System.Type)
        ' Builds a fixed-width text dump: first the table's ToString, then a header of property
        ' names each padded to name length + 1, then one line per row.
        Dim lValue As String
        Dim i, k, lLen, lLen1 As Integer
        Dim lPropertyInfo As PropertyInfo
        Dim lCurrentRow As Object = Activator.CreateInstance(iStructureType)
        Dim lPropertyInfos() As PropertyInfo = iStructureType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
        Dim lValueO As Object
        ' Stop pauses here only when a debugger is attached; without one the guard skips it.
        If System.Diagnostics.Debugger.IsAttached Then Stop
        ' A caller may pass Nothing to get a new writer back through the ByRef parameter, or pass
        ' an existing writer to append to it.
        If cTextWriter Is Nothing Then cTextWriter = New StringWriter
        If itTable Is Nothing Then
            cTextWriter.WriteLine("Table is Nothing!")
        Else
            cTextWriter.WriteLine(itTable.ToString)
            For Each lPropertyInfo In lPropertyInfos
                lLen = lPropertyInfo.Name.Length + 1
                cTextWriter.Write(lPropertyInfo.Name.ToString.PadRight(lLen))
            Next
            For i = 0 To itTable.Count - 1
                ' Rows are read by position through IList; each must be of iStructureType, since
                ' the PropertyInfo objects come from that type.
                lCurrentRow = CType(itTable, System.Collections.IList)(i)
                cTextWriter.WriteLine("")
                k = 0
                For Each lPropertyInfo In lPropertyInfos
                    lLen = lPropertyInfo.Name.Length + 1
                    lValueO = lPropertyInfo.GetValue(lCurrentRow, Nothing)
                    If Not lValueO Is Nothing Then
                        lValue = lValueO.ToString
                        ' lLen1 is taken before the newline replacement, which keeps the length
                        ' unchanged because each CR LF pair becomes two slashes.
                        lLen1 = Math.Min(lLen, lValue.Length)
                        lValue = lValue.Replace(ControlChars.NewLine, "//")
                        ' Non-string values keep their rightmost characters and strings their
                        ' leftmost. For column ENUM (width 5), the value 1234567 gives lLen1 =
                        ' Math.Min(5, 7) = 5 and prints "34567", while the string "ABCDEFG" prints
                        ' "ABCDE".
                        If lPropertyInfo.PropertyType.Name <> "String" Then
                            lValue = lValue.Substring(Math.Max(0, lValue.Length - lLen1))
                        Else
                            lValue = lValue.Substring(0, lLen1)
                        End If
                        cTextWriter.Write(lValue.PadRight(lLen))
                    Else
                        cTextWriter.Write("".PadRight(lLen))
                    End If
                    k += 1
                Next
            Next
        End If
        cTextWriter.WriteLine("")
    End Sub

    ''' <summary>
    ''' Finds the position of the named column among iStructureType's public instance properties and
    ''' builds the index by that position; an unknown name throws an Exception with "Column not
    ''' found!". Both overloads call GetProperties on the same type, so the position found here
    ''' selects the same property there.
    ''' </summary>
    Public Shared Function CreateHashIndex(ByVal iColumnName As String, ByVal itTable As System.Collections.CollectionBase, ByVal iStructureType As System.Type) As Hashtable ' Map(Of RSZ_X_ELTDIR)
        Dim lFound As Boolean
        Dim i As Integer
        Dim lPropertyInfo As PropertyInfo
        Dim lCurrentRow As Object = Activator.CreateInstance(iStructureType)
        Dim lPropertyInfos() As PropertyInfo = iStructureType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
        If Debugger.IsAttached Then Stop
        ' Wo steht die ELTUID oder der Key ???
        For Each lPropertyInfo In lPropertyInfos
            If lPropertyInfo.Name = iColumnName Then
                lFound = True : Exit For
            End If
            ' i advances only past non-matching properties, so on a match it holds the zero-based
            ' position.
            i += 1
        Next
        If lFound Then
            Return CreateHashIndex(i, itTable, iStructureType)
        End If
        If Debugger.IsAttached Then Stop
        Throw New Exception("Column not found!")
    End Function

    ''' <summary>
    ''' Returns a Hashtable from each row's value in the given column to the row itself, sized up
    ''' front to the row count.
    ''' </summary>
    Public Shared Function CreateHashIndex(ByVal iColumnIndex As Integer, ByVal itTable As System.Collections.CollectionBase, ByVal iStructureType As System.Type) As Hashtable ' Map(Of RSZ_X_ELTDIR)
        Dim lReturn As New Hashtable(itTable.Count)
        Dim lCurrentRow As Object = Activator.CreateInstance(iStructureType)
        Dim lPropertyInfos() As PropertyInfo = iStructureType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
        Dim lKey As Object
        If Debugger.IsAttached Then Stop
        ' Wo steht die ELTUID oder der Key ???

        For Each lCurrentRow In itTable
            lKey = lPropertyInfos(iColumnIndex).GetValue(lCurrentRow, Nothing)
            ' Rows whose key is Nothing are left out of the index. A key seen twice makes
            ' Hashtable.Add throw an ArgumentException, so the column must be unique among its
            ' non-Nothing values.
            If lKey IsNot Nothing Then lReturn.Add(lKey, lCurrentRow)
        Next

        Return lReturn
    End Function

    ''' <summary>
    ''' Chooses the XML reader or the text reader; the text reader takes no structure name because
    ''' it reads its column names from the file itself.
    ''' </summary>
    Public Shared Sub TableFromFile(ByVal iFileIsXML As Boolean, ByVal iPath As String, ByVal iFileName As String, ByVal iAbapStructureName As String, ByVal cTable As BExTable, ByVal iStructureType As System.Type)
        If iFileIsXML Then
            TableFromXML(iPath, iFileName, iAbapStructureName, cTable, iStructureType)
        Else
            TableFromTXT(iPath, iFileName, cTable, iStructureType)
        End If
    End Sub

    Public Shared Sub TableFromXML(ByVal iFileName As String, ByVal iAbapStructureName As String, ByVal cTable As System.Collections.CollectionBase, ByVal iStructureType As System.Type)
        TableFromXML(BExTableServices.FilePath, iFileName, iAbapStructureName, cTable, iStructureType)
    End Sub
    ''' <summary>
    ''' Anwenderdatei lesen, Eintrag iAbapStructureName innerhalb des Dateinamens
    ''' </summary>
    Public Shared Sub TableFromXML(ByVal iPath As String, ByVal iFileName As String, ByVal iAbapStructureName As String, ByVal cTable As System.Collections.CollectionBase, ByVal iStructureType As System.Type)
        Dim lDataSet As New System.Data.DataSet("Table")
        Dim lDataTable As System.Data.DataTable
        Dim lCurrentColumn As System.Data.DataColumn
        Dim lMapTableColumns() As Integer
        Dim i, k As Integer
        Dim lCurrentRow As System.Data.DataRow
        Dim lCurrentDTRow As Object = Activator.CreateInstance(iStructureType)
        Dim lPropertyInfos() As PropertyInfo = iStructureType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
        Dim lFullFileName As String

        If Debugger.IsAttached Then Stop

        lFullFileName = Path.Combine(iPath, iFileName)
        ' When the name as given does not exist, the .xml extension is tried; if that file is
        ' missing too, ReadXml throws.
        If Not File.Exists(lFullFileName) Then lFullFileName = Path.ChangeExtension(lFullFileName, ".xml")
        lDataSet.ReadXml(lFullFileName)
        ' The structure name must name a table in the file, as TableToXML writes it; otherwise the
        ' lookup returns Nothing.
        lDataTable = lDataSet.Tables.Item(iAbapStructureName)
        ' ReDim sets the upper bound, so the array has one slot more than there are columns; the
        ' loops use only positions up to Columns.Count - 1.
        ReDim lMapTableColumns(lDataTable.Columns.Count)
        'SAP_Structure to Table-Column assignment
        For Each lCurrentColumn In lDataTable.Columns
            lMapTableColumns(i) = -1
            For k = 0 To lPropertyInfos.Length - 1
                If lPropertyInfos(k).Name = lCurrentColumn.ColumnName Then
                    lMapTableColumns(i) = k : Exit For
                End If
            Next
            i += 1
        Next

        ' Each DataRow becomes a new instance added to cTable, and existing rows are kept, so
        ' reading the same file twice doubles the content.
        For Each lCurrentRow In lDataTable.Rows ' <row> or <d2p1:row> : Namespace wird ignoriert
            lCurrentDTRow = Activator.CreateInstance(iStructureType)
            For i = 0 To lDataTable.Columns.Count - 1
                If lMapTableColumns(i) >= 0 Then
                    ' Cell values are converted to the property type before they are passed to
                    ' SetValue.
                    lPropertyInfos(lMapTableColumns(i)).SetValue(lCurrentDTRow, Convert.ChangeType(lCurrentRow(i), lPropertyInfos(lMapTableColumns(i)).PropertyType, System.Globalization.CultureInfo.InvariantCulture), Nothing)
                End If
            Next
            CType(cTable, System.Collections.IList).Add(lCurrentDTRow)
        Next
    End Sub
    ''' <summary>
    ''' Name = "RSZ_X_ELTDIR"
    ''' </summary>
    Public Shared Function TableCreate(ByVal iName As String) As System.Collections.CollectionBase
        ' Accepts a name with or without the "Table" suffix, so "RSZ_X_ELTDIR" and
        ' "RSZ_X_ELTDIRTable" both give a new RSZ_X_ELTDIRTable.
        Dim lReturn As System.Collections.CollectionBase
        Dim lName As String
        If iName.EndsWith("Table") Then
            lName = iName
        Else
            lName = iName & "Table"
        End If
        Select Case lName
            Case "RSZ_X_ELTDIRTable" : lReturn = New RZX0.RSZ_X_ELTDIRTable
            Case "RSZ_X_ELTPROPTable" : lReturn = New RZX0.RSZ_X_ELTPROPTable
            Case "RSZ_X_ELTPRIOTable" : lReturn = New RZX0.RSZ_X_ELTPRIOTable
            Case "RSZ_X_ELTATTRTable" : lReturn = New RZX0.RSZ_X_ELTATTRTable
            Case "RSZ_X_ELTXREFTable" : lReturn = New RZX0.RSZ_X_ELTXREFTable
            Case "RSZ_X_COMPDIRTable" : lReturn = New RZX0.RSZ_X_COMPDIRTable
            Case "RSZ_X_COMPICTable" : lReturn = New RZX0.RSZ_X_COMPICTable
            Case "RSZ_X_SELECTTable" : lReturn = New RZX0.RSZ_X_SELECTTable
            Case "RSZ_X_RANGETable" : lReturn = New RZX0.RSZ_X_RANGETable
            Case "RSZ_X_CALCTable" : lReturn = New RZX0.RSZ_X_CALCTable
            Case "RSZ_X_VARTable" : lReturn = New RZX0.RSZ_X_VARTable
            Case "RSZ_X_CELTable" : lReturn = New RZX0.RSZ_X_CELTable
            Case "RSZ_X_UID_SERVERTable" : lReturn = New RZX0.RSZ_X_UID_SERVERTable
            ' ELTTXT_UI, ELTPRIO_2 and HIER_INFO are known to GetStructureType but not here, so
            ' those names return Nothing. This break only happens with an attached debugger.
            Case Else
                lReturn = Nothing
                If Debugger.IsAttached Then Debugger.Break()
        End Select
        Return lReturn
    End Function

    ''' <summary>
    ''' Writes into the fixed FilePath folder.
    ''' </summary>
    Public Shared Sub TableToXML(ByVal iFileName As String, ByVal iAbapStructureName As String, ByVal iTable As BExTable)
        TableToXML(BExTableServices.FilePath, iFileName, iAbapStructureName, iTable)
    End Sub

    ''' <summary>
    ''' Writes one BExTable as XML, with a DataTable named after the ABAP structure and without a
    ''' namespace, which is the name TableFromXML looks up when reading back; a file name without an
    ''' extension gets .xml.
    ''' </summary>
    Public Shared Sub TableToXML(ByVal iPath As String, ByVal iFileName As String, ByVal iAbapStructureName As String, ByVal iTable As BExTable)
        Dim lDataSet As New System.Data.DataSet("Table")
        Dim lFullFileName As String
        Dim lDataTable As System.Data.DataTable
        lFullFileName = Path.Combine(iPath, iFileName)
        If Path.GetExtension(lFullFileName) = String.Empty Then lFullFileName = Path.ChangeExtension(lFullFileName, ".xml")
        ' Copy detaches the first table from the DataSet that ToDataSet returns, since a DataTable
        ' can belong to only one DataSet and is added to a new one below.
        lDataTable = iTable.ToDataSet.Tables.Item(0).Copy()
        lDataTable.Namespace = String.Empty
        lDataTable.TableName = iAbapStructureName

        lDataSet.Tables.Add(lDataTable)
        ' Any existing file is removed before WriteXml creates it again.
        If File.Exists(lFullFileName) Then File.Delete(lFullFileName)


        lDataSet.WriteXml(lFullFileName)
    End Sub
    ' benötigt BExGeneratedAll
    Public Shared Sub TablesToXML(ByVal iFileName As String, ByVal iTables As Hashtable)
        ' Uses the changeable DefaultPath rather than FilePath.
        TablesToXML(DefaultPath, iFileName, iTables)
    End Sub

    ''' <summary>
    ''' Writes all tables of the Hashtable into one XML file under a DataSet named "Tables", sorting
    ''' each table in place first, so this call changes the tables in iTables. Each value must be a
    ''' BExTable.
    ''' </summary>
    Public Shared Sub TablesToXML(ByVal iPath As String, ByVal iFileName As String, ByVal iTables As Hashtable)
        Dim lDataSet As New System.Data.DataSet("Tables")
        Dim lFullFileName As String
        Dim lDE As DictionaryEntry
        Dim lTable As BExTable
        Dim lXTi As RZX0.RSZ_X_ELTXREFTable
        Dim lSortedList As SortedList
        Dim lDE1 As DictionaryEntry
        Dim lRangeA As RZX0.RSZ_X_RANGE
        Dim lRange As RZX0.RSZ_X_RANGETable

        lFullFileName = Path.Combine(iPath, iFileName) ' full name of resulting file
        If Path.GetExtension(lFullFileName) = String.Empty Then lFullFileName = Path.ChangeExtension(lFullFileName, ".xml")

        ' The sort key depends on the type: VIRTUAL for UID_SERVER, VARUNIID for VAR, SELTUID for
        ' ELTXREF, COMPUID for COMPDIR and COMPIC, a combined key for RANGE, and ELTUID for every
        ' other type.
        For Each lDE In iTables
            lTable = lDE.Value
            If TypeOf lTable Is RZX0.RSZ_X_UID_SERVERTable Then
                lTable.SortBy("VIRTUAL", "A")
            ElseIf TypeOf lTable Is RZX0.RSZ_X_VARTable Then
                lTable.SortBy("VARUNIID", "A")
            ElseIf TypeOf lTable Is RZX0.RSZ_X_ELTXREFTable Then
                lXTi = lTable
                ' The ELTXREF table stored under the WhereUsed key is set to Nothing, so it is
                ' neither sorted nor written.
                If lDE.Key.ToString = QDeTableNameHelper.WhereUsed.ToString Then
                    lTable = Nothing
                Else
                    lTable.SortBy("SELTUID", "A")
                End If
            ElseIf TypeOf lTable Is RZX0.RSZ_X_COMPDIRTable Or TypeOf lTable Is RZX0.RSZ_X_COMPICTable Then
                lTable.SortBy("COMPUID", "A")
            ElseIf TypeOf lTable Is RZX0.RSZ_X_RANGETable Then
                ' RANGE rows are ordered through a SortedList by the text ELTUID & IOBJNM & ENUM
                ' and then written back into the same table. Two rows with the same combined text
                ' make SortedList.Add throw an ArgumentException before the table is cleared.
                lSortedList = New SortedList
                lRange = lTable
                For Each lRangeA In lRange
                    lSortedList.Add(lRangeA.ELTUID & lRangeA.IOBJNM & lRangeA.ENUM, lRangeA)
                Next
                lRange.Clear()
                For Each lDE1 In lSortedList
                    lRange.Add(lDE1.Value)
                Next
            Else
                lTable.SortBy("ELTUID", "A")
            End If
            If lTable IsNot Nothing Then
                ' ToDataSet receives the DataSet built so far and returns it, so every table adds
                ' its DataTable to the same DataSet.
                lDataSet = lTable.ToDataSet(lDataSet)
            End If
        Next
        If File.Exists(lFullFileName) Then File.Delete(lFullFileName)

        lDataSet.WriteXml(lFullFileName)
    End Sub

    ''' <summary>
    ''' Splits off the first field at any separator character and returns it, leaving the rest in
    ''' cLine. With no separator left, cLine stays as it is, so further calls keep returning the
    ''' last field: "a&lt;TAB&gt;b" yields "a", then "b", then "b" again.
    ''' </summary>
    Private Shared Function TokenGet(ByRef cLine As String) As String
        Dim sTokens(1) As String
        sTokens = cLine.Split(mcSeparator, 2)
        If sTokens.Length > 1 Then cLine = sTokens(1)
        Return sTokens(0)
    End Function

    ''' <summary>
    ''' Reads a tab-separated export: a header line starting with the =*-*-*-*= marker whose fifth
    ''' field gives the column count, two lines that are skipped, a line of column names, then one
    ''' data line per row.
    ''' </summary>
    Public Shared Sub TableFromTXT(ByVal iPath As String, ByVal iFileName As String, ByVal ctTable As System.Collections.CollectionBase, ByVal iStructureType As System.Type)
        ' Der Header ist immer =*-*-*-*=
        ' Das Trennzeichen ist ControlChars.Tab (Ascii(9))
        Dim lFullFileName As String

        lFullFileName = Path.Combine(iPath, iFileName)
        If Not File.Exists(lFullFileName) Then lFullFileName = Path.ChangeExtension(lFullFileName, ".txt")
        ' When neither the name as given nor its .txt form exists, the method returns with ctTable
        ' left unchanged.
        If Not File.Exists(lFullFileName) Then Exit Sub
        Dim objReader As StreamReader = File.OpenText(lFullFileName)
        Try
            Dim lLine As String = objReader.ReadLine 'Header-Line =*-*-*-*=

            ' Die ersten Linen (PATH, TABLENAME, COLUMNS) überlesen
            Dim lABAPTablename, lPath As String
            Dim llCharLen, lColumnCount As Integer
            Dim lTokens() As String
            ' The second and third lines are read only to move past them; the fourth holds the
            ' column names.
            Dim lPathLine As String = objReader.ReadLine  'Path-Line
            Dim lTableNameLine As String = objReader.ReadLine  'Tablename-Line
            Dim lColumns As String = objReader.ReadLine 'Columns-Line <TAB>_ColumnHeader1<TAB>_ColumnHeader2...

            ' Die Kopfzeilen interpretieren
            lTokens = lLine.Split(mcSeparator)
            ' Without the marker, lColumnCount stays 0, so no column is mapped and each data line
            ' adds a row holding only default values. Val reads a leading number, so "12" gives 12
            ' and text without digits gives 0.
            If lTokens(0) = "=*-*-*-*=" Then
                lPath = lTokens(1)
                lABAPTablename = lTokens(2)
                llCharLen = Val(lTokens(3))
                lColumnCount = Val(lTokens(4))
            End If
            ' Clearing happens only after the header has been read, so a missing file keeps the
            ' old rows while an existing one replaces them.
            ctTable.Clear()

            'Zeilen interpretieren
            Dim X As Object = Activator.CreateInstance(iStructureType)
            Dim lPropertyInfos() As PropertyInfo = iStructureType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            Dim lColumn As String
            Dim i, k As Integer
            Dim lColumnIndices() As Integer
            Dim lPropertyInfo As PropertyInfo
            Dim lPropertyType As System.Type
            Dim lString As String
            ReDim lColumnIndices(lColumnCount)
            lTokens = lColumns.Split(mcSeparator)
            ' Column i of every data line is bound to the property named like token i of the
            ' columns line, or to -1 when no property matches; fewer tokens than lColumnCount make
            ' lTokens(i) throw an IndexOutOfRangeException.
            For i = 0 To lColumnCount - 1
                lColumn = lTokens(i) : lColumnIndices(i) = -1
                For k = 0 To lPropertyInfos.Length - 1
                    If lPropertyInfos(k).Name = lColumn Then
                        lColumnIndices(i) = k : Exit For
                    End If
                Next
            Next
            lLine = objReader.ReadLine
            Do While Not lLine Is Nothing
                X = Activator.CreateInstance(iStructureType)
                For i = 0 To lColumnCount - 1
                    ' Every field is consumed in order even when its column is unmapped, which
                    ' keeps later fields aligned.
                    lString = TokenGet(lLine)
                    If lColumnIndices(i) >= 0 Then
                        lPropertyInfo = lPropertyInfos(lColumnIndices(i))
                        lPropertyType = lPropertyInfo.PropertyType
                        ' Only String and Integer properties are filled. CType to Integer throws
                        ' an InvalidCastException on text that is not a number, including an empty
                        ' field, and properties of other types keep their defaults.
                        If lPropertyType Is GetType(String) Then
                            lPropertyInfo.SetValue(X, lString, Nothing)
                        ElseIf lPropertyType Is GetType(Integer) Then
                            lPropertyInfo.SetValue(X, CType(lString, Integer), Nothing)
                        Else
                            If Debugger.IsAttached Then Stop
                        End If
                    End If
                Next
                CType(ctTable, System.Collections.IList).Add(X)
                lLine = objReader.ReadLine
            Loop

            ' A file with exactly one data line whose second property (index 1) holds no text
            ' counts as an empty table and is cleared; this check needs the row type to have at
            ' least two properties.
            If ctTable.Count = 1 Then
                ' Der Fall einer Leerzeile
                Dim lContent As String
                Dim lIsEmptyLine As Boolean = True
                For Each X In ctTable
                    lContent = lPropertyInfos(1).GetValue(X, Nothing).ToString
                    If lContent <> "" Then lIsEmptyLine = False : Exit For
                Next
                If lIsEmptyLine Then ctTable.Clear()
            End If
        Finally
            objReader.Close()
        End Try

    End Sub

    Private Shared Function GetMethodFromStack(ByVal iCalls As Integer) As System.Reflection.MethodBase
        Dim stacktrace As StackTrace = New StackTrace()
        Dim stackframe As StackFrame = stacktrace.GetFrame(iCalls + 1)
        Return stackframe.GetMethod()
    End Function
    Private Shared Function DisplayClassAndMethod() As String
        Dim mb As System.Reflection.MethodBase = GetMethodFromStack(1)
        Return String.Format("{0}::{1} ", mb.ReflectedType.Name, mb.Name)
    End Function

    Private Shared Function CheckCaller(ByVal iClass As System.Type, Optional ByVal iCheckSubclasses As Boolean = False, Optional ByVal iMethodName As String = "") As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Typed overloads that cast the table to BExTable and pass the field name and direction on to
    ''' its SortBy.
    ''' </summary>
    Public Shared Sub SortBy(ByVal itTable As RZX0.RSZ_X_SELECTTable, ByVal iFieldName As String, ByVal iDirection As String)
        CType(itTable, BExTable).SortBy(iFieldName, iDirection)
    End Sub
    Public Shared Sub SortBy(ByVal itTable As RZX0.RSZ_X_ELTXREFTable, ByVal iFieldName As String, ByVal iDirection As String)
        CType(itTable, BExTable).SortBy(iFieldName, iDirection)
    End Sub
    Public Shared Sub SortBy(ByVal itTable As RZX0.RSZ_X_ELTPROPTable, ByVal iFieldName As String, ByVal iDirection As String)
        CType(itTable, BExTable).SortBy(iFieldName, iDirection)
    End Sub
End Class
