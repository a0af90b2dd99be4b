' Writes the filter values of a data provider's dimensions into a worksheet range, one dimension
' per row, and keeps that output in step with rendering, mode switches and deletion. Rendering
' runs RenderFilter, then CreateFilter, then CreateFilterItem for each dimension, and finally
' snapshots the written range into pContent. pFilterAddress remembers where output was last
' written, so DeleteFilter and SetFilterVisible can clear it. When the provider is offline, or the
' workbook switches back to runtime, the pContent snapshot is written back instead of new data.
' GetAttributes and SetAttributes store the settings as name/value pairs, with flags stored as "X"
' or empty.
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common

<System.CLSCompliant(False)> Public Class BExItemFilter
    Inherits BExExcelItem

#Region "Properties"
    Protected Friend Property AutoFit() As Boolean
        Get
            Return pAutoFit
        End Get
        Set(ByVal value As Boolean)
            pAutoFit = value
        End Set
    End Property

    Protected Friend Property DisplayCharText() As Boolean
        Get
            Return pDisplayCharText
        End Get
        Set(ByVal value As Boolean)
            pDisplayCharText = value
        End Set
    End Property

    ''' <summary>
    ''' Holds dimension InfoObject names, as filled by SetAttributes; when it is empty, CreateFilter
    ''' and RecordCount fall back to every dimension of the request.
    ''' </summary>
    Protected Friend Property FilteredDimensions() As ArrayList
        Get
            Return pFilteredDimensions
        End Get
        Set(ByVal value As ArrayList)
            pFilteredDimensions = value
        End Set
    End Property

    Protected Friend Property Presentation() As BExDimension.BExDimensionPresentation
        Get
            Return pPresentation
        End Get
        Set(ByVal value As BExDimension.BExDimensionPresentation)
            pPresentation = value
        End Set
    End Property

    ''' <summary>
    ''' Gives the text written into a filter cell; structures are asked without Presentation, other
    ''' dimensions with it, and Nothing gives an empty string.
    ''' </summary>
    Private ReadOnly Property FilterText(ByVal iDimension As BExDimension) As String
        Get
            If iDimension Is Nothing Then
                Return ""
            ElseIf Not iDimension.IsStructure Then
                Return iDimension.GetFilterText(100, pPresentation)
            Else
                Return iDimension.GetFilterText(100)
            End If
        End Get
    End Property

    Protected Friend Property HighlightDrilldown() As Boolean
        Get
            Return pHighlightDrilldown
        End Get
        Set(ByVal value As Boolean)
            pHighlightDrilldown = value
        End Set
    End Property
#End Region
#Region "Private Types"
    Private pAutoFit As Boolean = False
    Private pDisplayCharText As Boolean = False
    Private pFilteredDimensions As ArrayList = New ArrayList
    Private pPresentation As BExDimension.BExDimensionPresentation = BExDimension.BExDimensionPresentation.Text
    Private pHighlightDrilldown As Boolean = False
    ''' <summary>
    ''' Snapshot of the range's last written content and shapes, written back by SetFilterVisible
    ''' and by the offline path of CreateFilter.
    ''' </summary>
    Private pContent As BExRange = Nothing
    ''' <summary>
    ''' Set by OnNewResultSet and cleared by GetFilterValues once the provider is online or absent.
    ''' </summary>
    Private pNewResult As Boolean = False
    ''' <summary>
    ''' Address the filter output last occupied, kept apart from RangeAddress so DeleteFilter can
    ''' clear it as well as the current range.
    ''' </summary>
    Private pFilterAddress As String = ""
#End Region

#Region "Events"
    ''' <summary>
    ''' Handles right-clicks on this item's range by showing the runtime or design menu at the
    ''' cursor, and sets cCancel so Excel does not show its own menu; clicks outside the range are
    ''' left alone. Any other error also cancels the menu, and a DeleteMe signal removes this item
    ''' from the application.
    ''' </summary>
    Private Sub oBExApplication_SheetBeforeRightClick(ByVal iSheetName As String, ByVal iRange As Object, ByRef cCancel As Boolean) Handles oBExApplication.SheetBeforeRightClick
        ' Skipped while the item is being deleted.
        If oIsDeleting Then Exit Sub
        Try
            Dim lIsInRange As Boolean = False
            If Not iRange Is Nothing Then
                lIsInRange = IsSubSet(Range, iRange)
            End If
            If lIsInRange Then
                Dim lRow As Integer = iRange.Column - Range.Column + 1
                Dim lColumn As Integer = iRange.Row - Range.Row + 1
                Dim lX As Integer = System.Windows.Forms.Cursor.Position.X
                Dim lY As Integer = System.Windows.Forms.Cursor.Position.Y
                Dim lContextMenuShow As BExItemFilterContextMenu = New BExItemFilterContextMenu(Me)
                If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Runtime Then
                    If Not iRange Is Nothing Then lContextMenuShow.ShowContextMenu(iRange.Areas, lX, lY)
                Else
                    If Not iRange Is Nothing Then lContextMenuShow.ShowDesignContextMenu(iRange.Areas, lX, lY)
                End If
                cCancel = True
            End If
        Catch DeleteMe As BExItem.DeleteMe
            Application.Items.Delete(Name)
        Catch ex As Exception
            cCancel = True
            System.Diagnostics.Trace.WriteLine("BExItemFilter.Sheet_BeforeRightClick: " & ex.Message)
        End Try
    End Sub
#End Region

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Autofit is offered only when the AutoFit setting is on and neither the first column nor the
    ''' first row of the range is hidden; a missing range surfaces as NullReferenceException and
    ''' counts as not enabled.
    ''' </summary>
    Public Overrides ReadOnly Property AutoFitEnabled() As Boolean
        Get
            Try
                If Range.Columns(1).Hidden = True Then Return False
                If Range.Rows(1).Hidden = True Then Return False
            Catch ex As NullReferenceException
                Return False
            End Try

            Return AutoFit
        End Get
    End Property

    ''' <summary>
    ''' The same three entries as PossibleContextMenuEntries, all set to always visible.
    ''' </summary>
    Protected Overrides Sub CreateStandardContextMenu()
        Me(BExItemContextMenu.BExEntries.Back) = BExItemContextMenu.BExVisibility.Always
        Me(BExItemContextMenu.BExEntries.BackToStart) = BExItemContextMenu.BExVisibility.Always
        Me(BExItemContextMenu.BExEntries.QueryProperties) = BExItemContextMenu.BExVisibility.Always
    End Sub

    Public Overrides ReadOnly Property PossibleContextMenuEntries() As BExItemContextMenu.BExEntries()
        Get
            Dim lEntries As ArrayList = New ArrayList
            lEntries.Add(BExItemContextMenu.BExEntries.Back)
            lEntries.Add(BExItemContextMenu.BExEntries.BackToStart)
            lEntries.Add(BExItemContextMenu.BExEntries.QueryProperties)
            Return lEntries.ToArray(GetType(BExItemContextMenu.BExEntries))
        End Get
    End Property

    Protected Overrides ReadOnly Property DesignShapeTemplateName() As String
        Get
            Return BExSharedImageList.FileName(BExSharedImageList.BExImage.PropertiesFilter)
        End Get
    End Property

    Protected Overrides ReadOnly Property PropertiesForm() As System.Windows.Forms.Form
        Get
            Return New BExItemFilterProperties(Me)
        End Get
    End Property

    ''' <summary>
    ''' Serializes the settings after the base attributes. If the base returns Nothing, AddRange
    ''' throws ArgumentNullException, which is swallowed so only this item's pairs are returned.
    ''' lpItem is used without New, so it is a value type; each Add stores a copy, which lets one
    ''' variable be reused. Example: AutoFit on with two filtered dimensions gives PRESENTATION,
    ''' AUTOFIT=X, DISPLAY_CHAR_TEXT, HIGHLIGHT_DRILLDOWN, and FILTER_DIMENSIONS at indexes 0 and 1.
    ''' </summary>
    Protected Overrides Function GetAttributes() As dramevel.bi.et.analyzer.api.BExDeSer_ItemProp()
        Dim lpItem As BExDeSer_ItemProp
        Dim lList As ArrayList = New ArrayList

        Try
            lList.AddRange(MyBase.GetAttributes())
        Catch Ex As ArgumentNullException
        End Try
        With lpItem
            .Index = 0
            .Name = "PRESENTATION"
            Select Case Presentation
                Case BExDimension.BExDimensionPresentation.Key
                    .Value = "KEY"
                Case BExDimension.BExDimensionPresentation.TextAndKey
                    .Value = "TEXT_KEY"
                Case BExDimension.BExDimensionPresentation.KeyAndText
                    .Value = "KEY_TEXT"
                Case Else
                    .Value = "TEXT"
            End Select
            lList.Add(lpItem)
            .Index = 0
            .Name = "AUTOFIT"
            .Value = IIf(AutoFit = True, "X", "")
            lList.Add(lpItem)
            .Index = 0
            .Name = "DISPLAY_CHAR_TEXT"
            .Value = IIf(DisplayCharText = True, "X", "")
            lList.Add(lpItem)
            .Index = 0
            .Name = "HIGHLIGHT_DRILLDOWN"
            .Value = IIf(HighlightDrilldown = True, "X", "")
            lList.Add(lpItem)
            ' Index carries the list position, so SetAttributes can read the names back in order.
            For i As Integer = 0 To FilteredDimensions.Count - 1
                Dim lTechName As String = FilteredDimensions.Item(i)
                .Index = i
                .Name = "FILTER_DIMENSIONS"
                .Value = lTechName
                lList.Add(lpItem)
            Next i
        End With
        Return lList.ToArray(GetType(BExDeSer_ItemProp))
    End Function

    ''' <summary>
    ''' A DeleteMe raised while clearing the cells is ignored here so that the base deletion still
    ''' runs.
    ''' </summary>
    Protected Overrides Sub OnDelete()
        Try
            DeleteFilter()
        Catch DeleteMe As BExItem.DeleteMe
        End Try
        MyBase.OnDelete()
    End Sub

    ''' <summary>
    ''' Resets the settings and cached state to the same values the field initializers give.
    ''' </summary>
    Protected Overrides Sub OnDispose()
        AutoFit = False
        DisplayCharText = False
        HighlightDrilldown = False
        FilteredDimensions = New ArrayList
        Presentation = BExDimension.BExDimensionPresentation.Text
        pContent = Nothing
        pNewResult = False
        pFilterAddress = ""
        MyBase.OnDispose()
    End Sub

    Protected Overrides Sub OnF4ValueHelp(ByVal iRange As Object, ByRef cHandled As Boolean)
        MyBase.OnF4ValueHelp(iRange, cHandled)
    End Sub

    ''' <summary>
    ''' Icon clicks are ignored unless this item's worksheet is the active sheet.
    ''' </summary>
    Protected Overrides Sub OnIconClickThreaded(ByVal iShape As BExShape)
        If Application.Workbook.Activesheet.Name <> WorksheetName Then
            Exit Sub
        End If
        MyBase.OnIconClickThreaded(iShape)
    End Sub

    Protected Overrides Sub OnIsInRange(ByRef cIsInRange As Boolean)
        MyBase.OnIsInRange(cIsInRange)
    End Sub

    Protected Overrides Sub OnNewLines(ByRef cOk As Boolean, ByVal iParameter As BExParameter)
        MyBase.OnNewLines(cOk, iParameter)
    End Sub

    ''' <summary>
    ''' Marks a new result set; GetFilterValues clears the mark only when the provider is online or
    ''' missing.
    ''' </summary>
    Protected Overrides Sub OnNewResultSet()
        pNewResult = True
        GetFilterValues()
    End Sub

    Protected Overrides Sub OnRender(Optional ByVal iForceRendering As Boolean = False)
        RenderFilter()
    End Sub

    ''' <summary>
    ''' With an offline provider the old cells stay in place, and CreateFilter then writes the
    ''' pContent snapshot back rather than reading dimensions.
    ''' </summary>
    Protected Overrides Sub OnRenderClearOldRange()
        If DataProvider Is Nothing OrElse DataProvider.Online Then
            DeleteFilter()
        End If
    End Sub

    Protected Overrides Sub OnRendered(ByVal iItem As BExItem)
        MyBase.OnRendered(iItem)
    End Sub

    ''' <summary>
    ''' Design mode hides the filter output; nothing changes when drawing objects are protected.
    ''' </summary>
    Protected Overrides Sub OnSwitchToDesignMode()
        If DrawingObjectsProtected Then Exit Sub

        SetFilterVisible(False)
    End Sub

    ''' <summary>
    ''' Runtime mode writes the pContent snapshot back, under the same protection check.
    ''' </summary>
    Protected Overrides Sub OnSwitchToRuntimeMode()
        If DrawingObjectsProtected Then Exit Sub

        SetFilterVisible()
    End Sub

    ''' <summary>
    ''' Follows CreateFilter's choice of dimensions: the filtered list when it has entries,
    ''' otherwise all dimensions of the request.
    ''' </summary>
    Protected Friend Overrides Function RecordCount() As Integer
        If pFilteredDimensions.Count > 0 Then
            Return pFilteredDimensions.Count
        Else
            Return DataProvider.Request.Dimensions.Count
        End If
    End Function

    ''' <summary>
    ''' Reads the settings back from the stored pairs. Presentation accepts both the stored codes
    ''' and the display texts of BExAddInTexts, and any other value falls back to Text.
    ''' </summary>
    Protected Overrides Sub SetAttributes(ByVal iParameter As BExParameter)
        MyBase.SetAttributes(iParameter)

        Dim liPresentation As String = iParameter.Item("PRESENTATION")

        If liPresentation = "KEY" OrElse liPresentation = BExAddInTexts.Key Then
            Presentation = BExDimension.BExDimensionPresentation.Key
        ElseIf liPresentation = "TEXT_KEY" OrElse liPresentation = BExAddInTexts.TextAndKey Then
            Presentation = BExDimension.BExDimensionPresentation.TextAndKey
        ElseIf liPresentation = "KEY_TEXT" OrElse liPresentation = BExAddInTexts.KeyAndText Then
            Presentation = BExDimension.BExDimensionPresentation.KeyAndText
        Else
            Presentation = BExDimension.BExDimensionPresentation.Text
        End If

        ' Each flag is true only for the exact value "X".
        AutoFit = IIf((iParameter.Item("AUTOFIT") = "X"), True, False)
        HighlightDrilldown = IIf((iParameter.Item("HIGHLIGHT_DRILLDOWN") = "X"), True, False)
        If iParameter.Item("DISPLAY_CHAR_TEXT") = "X" Then
            DisplayCharText = True
        Else
            DisplayCharText = False
        End If

        ' Names are resolved against the current request; names the request does not know are
        ' dropped, and the InfoObject of each found dimension is stored.
        FilteredDimensions.Clear()

        Dim lList As IDictionary = iParameter.ItemList("FILTER_DIMENSIONS")

        For i As Integer = 0 To lList.Count - 1
            Dim lTechName As String = lList.Item(i)
            Dim lDimension As BExDimension = DataProvider.Request.Dimensions.Item(lTechName)

            If (Not lDimension Is Nothing) Then
                FilteredDimensions.Add(lDimension.InfoObject)
            End If
        Next i


        ' The snapshot is created only once; when the range has no value, the item's Name is
        ' passed to it.
        Dim liName As String = Nothing
        If (pContent Is Nothing) Then
            If Range.Value Is Nothing Then
                liName = Name
            End If
            pContent = New BExRange(Range, oShapeList, liName)
        End If
    End Sub
    Protected Overrides Sub SetDataProvider(ByVal iDataProvider As String)
        MyBase.SetDataProvider(iDataProvider)
    End Sub
    Protected Overrides Sub SetDefaultProperties()
        MyBase.SetDefaultProperties()
    End Sub
    ''' <summary>
    ''' Fills the range with one row per dimension. Without an online provider it writes back the
    ''' pContent snapshot instead and returns. Otherwise it picks the filtered dimensions, or all
    ''' request dimensions when none are set. It counts rows in liColumn and columns in liRow, where
    ''' liRow is 2 when DisplayCharText adds a label column. Example: three dimensions with
    ''' DisplayCharText give a 3 by 2 block, with liColumn=3 and liRow=2 passed to AdjustRange.
    ''' </summary>
    Private Sub CreateFilter(Optional ByVal iRange As Object = Nothing)
        If DataProvider Is Nothing OrElse DataProvider.Online = False Then
            BExRange.FillRange(Me, RangeAddress, pContent, DisplayFormats)
            pFilterAddress = RangeAddress
            pContent = New BExRange(Range, oShapeList)
            Exit Sub
        End If
        Dim lRange As Object = Nothing
        If iRange Is Nothing Then
            lRange = Range
        Else
            lRange = iRange
        End If
        Dim lDataProvider As BExDataProvider = DataProvider
        ' A request that is missing, unnamed or without dimensions writes no filter rows and just
        ' snapshots the range.
        If lDataProvider Is Nothing OrElse lDataProvider.Request Is Nothing OrElse lDataProvider.Name Is Nothing OrElse lDataProvider.Request.Dimensions.Count <= 0 Then
            If lDataProvider Is Nothing Then
                lRange.Cells(1, 1).Value = BExAddInTexts.NoDataProviderAssigned
            End If
            pContent = New BExRange(lRange)
        Else
            Dim liColumn As Integer = 0, liRow As Integer = 1
            GetFilterValues()
            If pDisplayCharText Then liRow += 1
            If pFilteredDimensions.Count > 0 Then
                For i As Integer = 0 To pFilteredDimensions.Count - 1
                    ' Names not found in the request are skipped without taking a row, so the rows
                    ' stay contiguous.
                    Dim lName As String = pFilteredDimensions.Item(i)
                    Dim lDimension As BExDimension = lDataProvider.Request.Dimensions.Item(lName)

                    If Not lDimension Is Nothing Then
                        liColumn += 1
                        CreateFilterItem(lRange, liColumn, lDimension)
                    End If
                Next i
            Else
                For Each filterR As BExDimension In lDataProvider.Request.Dimensions
                    If Not filterR Is Nothing Then
                        liColumn += 1
                        CreateFilterItem(lRange, liColumn, filterR)
                    End If
                Next
            End If


            ' Keeps the size passed to AdjustRange at least 1 by 1 when no dimension was written.
            If liColumn <= 0 Then liColumn = 1
            If liRow <= 0 Then liRow = 1

            AdjustRange(lRange, liColumn, liRow)
            pFilterAddress = lRange.Address
            pContent = New BExRange(lRange, oShapeList)
            ' Hands the written address to the autofit logic when AutoFit is on.
            If AutoFit Then oAutofitRangeAddress = pFilterAddress
        End If
    End Sub
    ''' <summary>
    ''' iRow is the row counter from CreateFilter. With DisplayCharText the label goes in column 1
    ''' and the filter value moves to column 2. Non-measure dimensions get the drilldown style when
    ''' HighlightDrilldown is on; all others get the plain filter style.
    ''' </summary>
    Private Sub CreateFilterItem(ByVal iRange As Object, ByVal iRow As Integer, ByVal iDimension As BExDimension)
        Dim lRange As Object = Nothing
        If iRange Is Nothing Then
            lRange = Range
        Else
            lRange = iRange
        End If
        Dim liColumn As Integer = 1
        Dim lCell As Object = Nothing
        If DisplayCharText Then
            lCell = lRange(iRow, liColumn)
            lCell.Value = iDimension.Text
            BExConnect.AssignStyle(Application.WorkbookName, WorksheetName, lCell.Address, "SAPBEXchaText")
            liColumn += 1
        End If
        lCell = lRange(iRow, liColumn)
        lCell.Value = FilterText(iDimension)
        If iDimension.Axis <> BExDimension.BExAxis.Measure And HighlightDrilldown = True Then
            BExConnect.AssignStyle(Application.WorkbookName, WorksheetName, lCell.Address, "SAPBEXfilterDrill")
        Else
            BExConnect.AssignStyle(Application.WorkbookName, WorksheetName, lCell.Address, "SAPBEXfilterItem")
        End If

    End Sub
    ''' <summary>
    ''' Clears both the last written address and the current range, since the two can differ, then
    ''' forgets the old address.
    ''' </summary>
    Private Sub DeleteFilter()
        ClearAddress(pFilterAddress, True, True)
        pFilterAddress = ""
        ClearAddress(RangeAddress, True, True)
    End Sub
    ''' <summary>
    ''' Only consumes the pNewResult mark; with an offline provider the mark stays set for a later
    ''' call.
    ''' </summary>
    Private Sub GetFilterValues()
        If pNewResult = False Then Exit Sub
        If Not DataProvider Is Nothing Then
            If DataProvider.Online = False Then
                Exit Sub
            End If
        End If

        pNewResult = False
    End Sub
    ''' <summary>
    ''' Does nothing in design mode; when the range no longer resolves, the item deletes itself
    ''' instead.
    ''' </summary>
    Private Sub RenderFilter()
        If Me.Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Design Then
            Exit Sub
        End If
        Dim lRange As Object = Range
        If lRange Is Nothing Then
            Application.Items.Delete(Name)
            Exit Sub
        End If
        CreateFilter(lRange)
    End Sub
    ''' <summary>
    ''' True writes the snapshot back and records RangeAddress as the filter address. False clears
    ''' the last filter address, or RangeAddress if nothing has been written yet.
    ''' </summary>
    Private Sub SetFilterVisible(Optional ByVal iVisible As Boolean = True)
        Select Case iVisible
            Case True
                BExRange.FillRange(Me, RangeAddress, pContent, DisplayFormats)
                pFilterAddress = RangeAddress
                pContent = New BExRange(Range, oShapeList)
            Case False
                If pFilterAddress = "" Then pFilterAddress = RangeAddress
                ClearAddress(pFilterAddress, True, True)
        End Select
    End Sub
End Class
