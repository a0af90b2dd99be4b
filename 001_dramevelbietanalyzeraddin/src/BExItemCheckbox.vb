' Renders an Excel range as a group of checkboxes, one per member of a chosen dimension, with
' Submit and Clear buttons that turn the ticked keys into filters on target data providers.
' Settings travel through GetAttributes/SetAttributes as name/value pairs. A new result set or a
' dimension change raises pNewResult, so GetCheckBoxValues reloads the member table.
' CreateCheckBox then draws label, checkboxes and buttons and records the addresses and content it
' used. DeleteCheckBox, the mode switches and offline rendering rely on that recorded state
' (pCheckBoxAddress, pCheckBoxLabelAddress, pContent, oShapeList) to clear or restore the sheet.
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication
<CLSCompliant(False)> _
Public Class BExItemCheckbox
    Inherits BExExcelItem

#Region "Declarations"

    ''' <summary>
    ''' Technical name of the dimension; it is looked up in the data provider's request on every
    ''' access of the BExDimension property.
    ''' </summary>
    Private pDimension As String = Nothing
    Private pDisplayHorizontal As Boolean = False
    Private pDisplayLabel As Boolean = False
    ''' <summary>
    ''' Upper limit handed to GetMemberList; SetAttributes and OnDispose fall back to this same
    ''' value of 20.
    ''' </summary>
    Private pNumberOfDisplayedValues As Integer = 20
    Private pPresentation As BExDimension.BExDimensionPresentation = BExDimension.BExDimensionPresentation.TEXT
    Private pReadMode As BExDimension.BExDimensionReadMode = BExDimension.BExDimensionReadMode.Dimension
    Private pTextType As BExDimension.BExDimensionTextType = BExDimension.BExDimensionTextType.DEFAULT
    ''' <summary>
    ''' Snapshot of the rendered range and its shapes, taken after each draw; offline or after
    ''' leaving design mode, BExRange.FillRange writes it back instead of querying the server.
    ''' </summary>
    Private pContent As BExRange = Nothing
    ''' <summary>
    ''' Address last drawn into, kept so DeleteCheckBox and SetCheckBoxVisible can clear it even if
    ''' the item's range has moved since.
    ''' </summary>
    Private pCheckBoxAddress As String = ""
    ''' <summary>
    ''' Address of the label row; DeleteCheckBoxLabel clears it and then resets it to Nothing.
    ''' </summary>
    Private pCheckBoxLabelAddress As String = ""
    ''' <summary>
    ''' Member rows from the last GetCheckBoxValues call, one checkbox per row; stays Nothing when
    ''' no dimension could be resolved.
    ''' </summary>
    Private pCheckBoxValues As DataTable = Nothing
    ''' <summary>
    ''' Set when the member list must be reloaded (new result set or a changed DIMENSION attribute);
    ''' GetCheckBoxValues clears it only after it actually reloads.
    ''' </summary>
    Private pNewResult As Boolean = False

#End Region 'Declarations

#Region "Properties"

    ''' <summary>
    ''' Only Back and BackToStart are offered, matching the entries CreateStandardContextMenu makes
    ''' always visible.
    ''' </summary>
    Public Overrides ReadOnly Property PossibleContextMenuEntries() As BExItemContextMenu.BExEntries()
        Get
            Dim lList As New ArrayList
            lList.Add(BExItemContextMenu.BExEntries.Back)
            lList.Add(BExItemContextMenu.BExEntries.BackToStart)
            Return lList.ToArray(GetType(BExItemContextMenu.BExEntries))
        End Get
    End Property

    Protected Overrides ReadOnly Property DesignShapeTemplateName() As String
        Get
            Return BExSharedImageList.FileName(BExSharedImageList.BExImage.ShapeCheckBox)
        End Get
    End Property 'DesignShapeTemplateName

    Protected Overrides ReadOnly Property PropertiesForm() As System.Windows.Forms.Form
        Get
            Return New BExItemCheckboxProperties(Me)
        End Get
    End Property 'PropertiesForm

    ''' <summary>
    ''' Returns Nothing rather than failing when there is no data provider or no request yet, so
    ''' callers such as CreateCheckBox check for Nothing and stop drawing.
    ''' </summary>
    Protected Friend ReadOnly Property BExDimension() As BExDimension
        Get
            If DataProvider Is Nothing OrElse _
                DataProvider.Request Is Nothing Then Return Nothing
            Return DataProvider.Request.Dimensions.Item(pDimension)
        End Get
    End Property

    Protected Friend Property Dimension() As String
        Get
            Return pDimension
        End Get
        Set(ByVal aValue As String)
            pDimension = aValue
        End Set
    End Property

    Protected Friend Property DisplayHorizontal() As Boolean
        Get
            Return pDisplayHorizontal
        End Get
        Set(ByVal aValue As Boolean)
            pDisplayHorizontal = aValue
        End Set
    End Property

    Protected Friend Property DisplayLabel() As Boolean
        Get
            Return pDisplayLabel
        End Get
        Set(ByVal aValue As Boolean)
            pDisplayLabel = aValue
        End Set
    End Property

    Protected Friend Property NumberOfDisplayedValues() As Integer
        Get
            Return pNumberOfDisplayedValues
        End Get
        Set(ByVal aValue As Integer)
            pNumberOfDisplayedValues = aValue
        End Set
    End Property

    Protected Friend Property Presentation() As BExDimension.BExDimensionPresentation
        Get
            Return pPresentation
        End Get
        Set(ByVal aValue As BExDimension.BExDimensionPresentation)
            pPresentation = aValue
        End Set
    End Property

    Protected Friend Property ReadMode() As BExDimension.BExDimensionReadMode
        Get
            Return pReadMode
        End Get
        Set(ByVal aValue As BExDimension.BExDimensionReadMode)
            pReadMode = aValue
        End Set
    End Property

    Protected Friend Property TextType() As BExDimension.BExDimensionTextType
        Get
            Return pTextType
        End Get
        Set(ByVal aValue As BExDimension.BExDimensionTextType)
            pTextType = aValue
        End Set
    End Property

    ''' <summary>
    ''' Collects the keys of all ticked checkboxes, skipping the Submit and Clear buttons by their
    ''' command. Each shape is first looked up among the worksheet's form checkboxes by name, where
    ''' Value 1 means ticked. If that lookup yields Nothing, the shape's own control is read
    ''' instead. A COMException on one shape skips only that shape. The result can include
    ''' "!MUL_SEL" when the summary checkbox for a multi-value filter is ticked.
    ''' </summary>
    Private ReadOnly Property CheckboxesChecked() As ArrayList
        Get
            Dim lCheckedCheckboxes As New ArrayList
            For Each lShape As BExShape In oShapeList
                If lShape.Command = SubmitButtonName Then Continue For
                If lShape.Command = ClearButtonName Then Continue For
                Try
                    Dim lCheckbox As Object = Worksheet.CheckBoxes(lShape.Name)
                    If Not lCheckbox Is Nothing Then
                        If lCheckbox.Value = 1 Then
                            lCheckedCheckboxes.Add(lShape.Command)
                        End If
                    Else
                        If lShape.Control.Value = 1 Then
                            lCheckedCheckboxes.Add(lShape.Command)
                        End If
                    End If
                Catch lError As COMException
                End Try
            Next lShape
            Return lCheckedCheckboxes
        End Get
    End Property

    ''' <summary>
    ''' Command names are built from the item name, so two checkbox items on one workbook never
    ''' share button commands.
    ''' </summary>
    Private ReadOnly Property ClearButtonName() As String
        Get
            Return Me.Name + "_Clear"
        End Get
    End Property

    Private ReadOnly Property SubmitButtonName() As String
        Get
            Return Me.Name + "_Submit"
        End Get
    End Property

#End Region 'Properties

#Region "Functions"

    Protected Overrides Sub CreateStandardContextMenu()
        Me.Item(BExItemContextMenu.BExEntries.Back) = BExItemContextMenu.BExVisibility.Always
        Me.Item(BExItemContextMenu.BExEntries.BackToStart) = BExItemContextMenu.BExVisibility.Always
    End Sub

    ''' <summary>
    ''' Serialises the item settings after the base attributes; an ArgumentNullException from the
    ''' base is ignored so this item's own pairs are still returned. Flags are stored as "X" or "".
    ''' Enum values are written as the exact strings SetAttributes matches, e.g. ReadMode Result is
    ''' written as "Posted values (Q)" and read back as Result. Any value outside the listed cases
    ''' is written as the default, so a round trip always yields Dimension/DEFAULT/TEXT for it.
    ''' </summary>
    Protected Overrides Function GetAttributes() As BExDeSer_ItemProp()
        Dim lList As New ArrayList
        Dim lProp As BExDeSer_ItemProp
        Try
            lList.AddRange(MyBase.GetAttributes())
        Catch e As ArgumentNullException
        End Try
        With lProp
            .Index = 0
            .Name = "DISPLAY_LABEL"
            .Value = IIf(pDisplayLabel, "X", "")
            lList.Add(lProp)
            .Index = 0
            .Name = "DISPLAY_STYLE"
            .Value = IIf(pDisplayHorizontal, "X", "")
            lList.Add(lProp)
            .Index = 0
            .Name = "DIMENSION"
            .Value = pDimension
            lList.Add(lProp)
            .Index = 0
            .Name = "READ_MODE"
            Select Case pReadMode
                Case BExDimension.BExDimensionReadMode.Masterdata
                    .Value = "Masterdata table (M)"
                Case BExDimension.BExDimensionReadMode.Result
                    .Value = "Posted values (Q)"
                Case Else
                    .Value = "Dimension table (D)"
            End Select
            lList.Add(lProp)
            .Index = 0
            .Name = "TEXTTYPE"
            Select Case pTextType
                Case BExDimension.BExDimensionTextType.LONG
                    .Value = "LONG"
                Case BExDimension.BExDimensionTextType.MID
                    .Value = "MIDDLE"
                Case BExDimension.BExDimensionTextType.SHORT
                    .Value = "SHORT"
                Case Else
                    .Value = "DEFAULT"
            End Select
            lList.Add(lProp)
            .Index = 0
            .Name = "PRESENTATION"
            Select Case pPresentation
                Case BExDimension.BExDimensionPresentation.KEY
                    .Value = "KEY"
                Case BExDimension.BExDimensionPresentation.TEXT_KEY
                    .Value = "TEXT_KEY"
                Case BExDimension.BExDimensionPresentation.KEY_TEXT
                    .Value = "KEY_TEXT"
                Case Else
                    .Value = "TEXT"
            End Select
            lList.Add(lProp)
            .Index = 0
            .Name = "MAX_DISPLAY_VALUE"
            .Value = pNumberOfDisplayedValues.ToString
            lList.Add(lProp)
        End With
        Return lList.ToArray(GetType(BExDeSer_ItemProp))
    End Function 'GetAttributes

    ''' <summary>
    ''' DeleteMe from DeleteCheckBox is swallowed so the base deletion still runs.
    ''' </summary>
    Protected Overrides Sub OnDelete()
        Try
            DeleteCheckBox()
        Catch ex As BExItem.DeleteMe
        End Try
        MyBase.OnDelete()
    End Sub 'OnDelete

    ''' <summary>
    ''' Restores the same defaults the fields are declared with, except that both addresses become
    ''' Nothing instead of "".
    ''' </summary>
    Protected Overrides Sub OnDispose()
        pDimension = Nothing
        pDisplayHorizontal = False
        pDisplayLabel = False
        pNumberOfDisplayedValues = 20
        pPresentation = BExDimension.BExDimensionPresentation.TEXT
        pReadMode = BExDimension.BExDimensionReadMode.Dimension
        pTextType = BExDimension.BExDimensionTextType.DEFAULT
        pContent = Nothing
        pNewResult = False
        pCheckBoxAddress = Nothing
        pCheckBoxLabelAddress = Nothing
        pCheckBoxValues = Nothing
        MyBase.OnDispose()
    End Sub 'OnDispose

    Protected Overrides Sub OnF4ValueHelp(ByVal iRange As Object, ByRef cHandled As Boolean)
        MyBase.OnF4ValueHelp(iRange, cHandled)
    End Sub 'OnF4ValueHelp

    ''' <summary>
    ''' Only the Submit and Clear commands are acted on; clicks on the value checkboxes fall
    ''' through, since their state is read later by CheckboxesChecked. Clicks are ignored unless
    ''' this item's sheet is the active one.
    ''' </summary>
    Protected Overrides Sub OnIconClickThreaded(ByVal iShape As BExShape)
        If Application.Workbook.Activesheet.Name <> WorksheetName Then Return
        Select Case iShape.Command
            Case SubmitButtonName
                btnSubmit_Clicked()
            Case ClearButtonName
                btnClear_Clicked()
        End Select

    End Sub

    Protected Overrides Sub OnIsInRange(ByRef cIsInRange As Boolean)
        MyBase.OnIsInRange(cIsInRange)
    End Sub 'OnIsInRange

    Protected Overrides Sub OnNewLines(ByRef cOk As Boolean, ByVal iParameter As BExParameter)
        MyBase.OnNewLines(cOk, iParameter)
    End Sub 'OnNewLines

    ''' <summary>
    ''' The flag must be set before the call, because GetCheckBoxValues returns at once while
    ''' pNewResult is False.
    ''' </summary>
    Protected Overrides Sub OnNewResultSet()
        pNewResult = True
        GetCheckBoxValues()
    End Sub 'OnNewResultset

    Protected Overrides Sub OnRender(Optional ByVal iForceRendering As Boolean = False)
        RenderCheckBox()
    End Sub 'OnRender

    ''' <summary>
    ''' While the provider is offline the drawn shapes are kept, because CreateCheckBox then only
    ''' restores pContent and cannot rebuild them from server data.
    ''' </summary>
    Protected Overrides Sub OnRenderClearOldRange()
        If DataProvider Is Nothing OrElse DataProvider.Online Then
            DeleteCheckBox()
        End If
    End Sub 'OnRenderClearOldRange

    Protected Overrides Sub OnRendered(ByVal iItem As BExItem)
        MyBase.OnRendered(iItem)
    End Sub 'OnRendered

    ''' <summary>
    ''' With protected drawing objects the shapes cannot be changed, so neither mode switch touches
    ''' them.
    ''' </summary>
    Protected Overrides Sub OnSwitchToDesignMode()
        If DrawingObjectsProtected Then Return
        SetCheckBoxVisible(False)
    End Sub 'OnSwitchToDesignMode

    Protected Overrides Sub OnSwitchToRuntimeMode()
        If DrawingObjectsProtected Then Return
        SetCheckBoxVisible(True)
    End Sub 'OnSwitchToRuntimeMode

    ''' <summary>
    ''' Reads back the pairs written by GetAttributes; unknown enum strings fall back to the
    ''' defaults. A missing DISPLAY_STYLE or DISPLAY_LABEL yields False, because only "X" counts.
    ''' MAX_DISPLAY_VALUE is converted from its string implicitly, and an empty value gives 20.
    ''' </summary>
    Protected Overrides Sub SetAttributes(ByVal iParameter As BExParameter)
        MyBase.SetAttributes(iParameter)
        If iParameter.Item("DISPLAY_STYLE", 0) = "X" Then
            pDisplayHorizontal = True
        Else
            pDisplayHorizontal = False
        End If
        If iParameter.Exist("DIMENSION") Then
            Dim lDimension As String = iParameter.Item("DIMENSION", 0)
            ' A different dimension invalidates the cached member table, so the next
            ' GetCheckBoxValues reloads it.
            If pDimension <> lDimension Then pNewResult = True
            pDimension = lDimension
        End If
        If iParameter.Item("DISPLAY_LABEL", 0) = "X" Then
            pDisplayLabel = True
        Else
            pDisplayLabel = False
        End If
        If Not iParameter.Item("MAX_DISPLAY_VALUE", 0) = "" Then
            pNumberOfDisplayedValues = iParameter.Item("MAX_DISPLAY_VALUE", 0)
        Else
            pNumberOfDisplayedValues = 20
        End If
        Select Case iParameter.Item("READ_MODE", 0)
            Case "Masterdata table (M)"
                pReadMode = BExDimension.BExDimensionReadMode.Masterdata
            Case "Posted values (Q)"
                pReadMode = BExDimension.BExDimensionReadMode.Result
            Case Else
                pReadMode = BExDimension.BExDimensionReadMode.Dimension
        End Select
        Select Case iParameter.Item("PRESENTATION", 0)
            Case "KEY"
                pPresentation = BExDimension.BExDimensionPresentation.KEY
            Case "TEXT_KEY"
                pPresentation = BExDimension.BExDimensionPresentation.TEXT_KEY
            Case "KEY_TEXT"
                pPresentation = BExDimension.BExDimensionPresentation.KEY_TEXT
            Case Else
                pPresentation = BExDimension.BExDimensionPresentation.TEXT
        End Select
        Select Case iParameter.Item("TEXTTYPE", 0)
            Case "LONG"
                pTextType = BExDimension.BExDimensionTextType.LONG
            Case "MIDDLE"
                pTextType = BExDimension.BExDimensionTextType.MID
            Case "SHORT"
                pTextType = BExDimension.BExDimensionTextType.SHORT
            Case Else
                pTextType = BExDimension.BExDimensionTextType.DEFAULT
        End Select
        ' The content snapshot is created only once. If the range holds no value yet, the item's
        ' own name is passed to BExRange; otherwise Nothing is passed.
        Dim lNewName As String = Nothing
        If pContent Is Nothing Then
            If Range.Value Is Nothing Then
                lNewName = MyBase.Name
            End If
            pContent = New BExRange(Range, oShapeList, lNewName)
        End If
    End Sub 'SetAttributes

    Protected Overrides Sub SetDataProvider(ByVal iDataProvider As String)
        MyBase.SetDataProvider(iDataProvider)
    End Sub 'SetDataProvider

    Protected Overrides Sub SetDefaultProperties()
        MyBase.SetDefaultProperties()
    End Sub 'SetDefaultProperties

    ''' <summary>
    ''' Two paths. Without a provider, or offline, the last snapshot is written back to the range
    ''' and taken again. Online, the member list is loaded and the label, one checkbox per member
    ''' and the two buttons are drawn. Then the range is resized, styled and recorded. It returns
    ''' early, having drawn nothing, when the dimension cannot be resolved.
    ''' </summary>
    Private Sub CreateCheckBox(Optional ByVal iRange As Object = Nothing)
        If DataProvider Is Nothing OrElse _
            DataProvider.Online = False Then
            BExRange.FillRange(Me, RangeAddress, pContent, DisplayFormats)
            pCheckBoxAddress = RangeAddress
            pContent = New BExRange(Range, oShapeList)
        Else
            Dim lRange As Object = Nothing
            If iRange Is Nothing Then
                lRange = Range
            Else
                lRange = iRange
            End If
            If BExDimension Is Nothing Then Return
            GetCheckBoxValues()
            ' These counters are passed to CreateCheckBoxItem as row (lShapeLeft) and column
            ' (lShapeTop). The label takes the first row in vertical layout and two rows' worth of
            ' offset in horizontal layout.
            Dim lShapeLeft As Integer = 0
            Dim lShapeTop As Integer = 1
            CreateCheckBoxLabel(lRange)
            If pDisplayLabel Then
                If pDisplayHorizontal Then
                    lShapeLeft = 2
                Else
                    lShapeLeft = 1
                End If
            End If
            ' For a structure dimension the ticks stay off whenever every member is visible. If
            ' any member has visibility No, lMemberList becomes False and the filter-based ticks
            ' are kept.
            Dim lExternalKey As Boolean = False
            lExternalKey = BExDimension.IsStructure

            Dim lMemberList As Boolean = True
            If lExternalKey Then
                For Each lMember As BExMember In Me.BExDimension.Members
                    If lMember.Visiblity = BExMember.BExVisibility.No Then
                        lMemberList = False
                        Exit For
                    End If
                Next lMember
            End If

            ' True when the dimension is filtered only by single values. In that case each
            ' filter's Low value is hashed once and used to pre-tick matching checkboxes.
            ' Otherwise a leading, ticked "!MUL_SEL" checkbox shows the filter text instead.
            Dim lMultiSelectionOn As Boolean = BExDimension.Filters.IsOnlySingleValues
            If Not pCheckBoxValues Is Nothing Then
                Dim lHW As New Hashtable
                If BExDimension.Filters.IsOnlySingleValues Then
                    For Each lFilter As BExFilter In BExDimension.Filters
                        If lHW.Contains(lFilter.Low) = False Then
                            lHW.Add(lFilter.Low, Nothing)
                        End If
                    Next lFilter
                Else
                    BExFilterItemsPropHelper.Increase(lShapeTop, lShapeLeft, Me.pDisplayHorizontal)
                    Me.CreateCheckBoxItem("!MUL_SEL", BExDimension.GetFilterText(0), True, lRange, lShapeLeft, lShapeTop)
                End If
                Dim lCheckedCheckBoxCount As Integer = 0
                For Each lRow As DataRow In pCheckBoxValues.Rows
                    BExFilterItemsPropHelper.Increase(lShapeTop, lShapeLeft, Me.pDisplayHorizontal)

                    ' Values in the dimension's column are read late-bound. For non-structure
                    ' dimensions the caption is the value's ToString, or its external value when
                    ' ToString gives Nothing. For structures it is the member text.
                    Dim lQueryItem As Object = lRow.Item(pDimension)
                    Dim lKeyValue As String = lQueryItem.CharacteristicValueinternal
                    Dim lCaptionValue As String = Nothing
                    If Not BExDimension.IsStructure Then
                        If CType(lQueryItem, BExDimension.CharacteristicValue).ToString Is Nothing Then
                            lCaptionValue = lQueryItem.CharacteristicValueExternal
                        Else
                            lCaptionValue = CType(lQueryItem, BExDimension.CharacteristicValue).ToString
                        End If
                    Else
                        lCaptionValue = CType(lQueryItem, BExMember).Text
                    End If

                    ' An empty internal key falls back to matching the caption against the filter
                    ' values.
                    Dim lChecked As Boolean = lHW.Contains(lKeyValue)
                    If lChecked = False Then
                        If lKeyValue = "" Then
                            lChecked = lHW.Contains(lCaptionValue)
                        End If
                    End If

                    ' The count is taken before the structure rule below can clear the tick, so
                    ' the completeness check still reflects the filter matches.
                    If lChecked Then
                        lCheckedCheckBoxCount += 1
                    End If

                    If lExternalKey AndAlso lMemberList Then
                        lChecked = False
                    End If

                    Me.CreateCheckBoxItem(lKeyValue, lCaptionValue, lChecked, lRange, lShapeLeft, lShapeTop)
                Next lRow
                ' Warns when the list cannot show the whole filter. For example, a filter on three
                ' single values of which only two appear among the displayed members gives 2 ≠ 3,
                ' so a render message is added.
                If lMultiSelectionOn And Not lCheckedCheckBoxCount = lHW.Count Then
                    Me.Application.Messages.AddRenderMessage(BExAddInTexts.CheckboxGroupDoesNotDislpayCompleteFilter)
                End If
            End If
            ' With no values and no label lShapeLeft is still 0. It is clamped to 1 and then moved
            ' one row further, so the buttons land on row 2: Submit in column 1 and Clear in
            ' column 2.
            If lShapeLeft <= 0 Then
                lShapeLeft = 1
            End If
            If lShapeTop <= 0 Then
                lShapeTop = 1
            End If
            lShapeLeft += 1
            CreateCheckBoxButton(SubmitButtonName, BExAddInTexts.Submit, lRange, lShapeLeft, 1)
            CreateCheckBoxButton(ClearButtonName, BExAddInTexts.Clear, lRange, lShapeLeft, 2)

            If lShapeLeft <= 0 Then
                lShapeLeft = 1
            End If
            If lShapeTop <= 0 Then
                lShapeTop = 1
            End If
            ' In vertical layout the column count of the range replaces lShapeTop before
            ' AdjustRange.
            If pDisplayHorizontal = False Then
                lShapeTop = lRange.Columns.Count
            End If
            AdjustRange(lRange, lShapeLeft, lShapeTop)
            RenderCheckBoxStyle(lRange)
            ' The final address and the snapshot are recorded last, after AdjustRange, so later
            ' clearing and offline restores cover the resized area.
            pCheckBoxAddress = lRange.Address()
            pContent = New BExRange(lRange, oShapeList)
        End If
    End Sub 'CreateCheckBox

    ''' <summary>
    ''' Places a form button on row iRow. Height and top come from that row's first cell. With
    ''' horizontal layout or a multi-column range the button takes a cell's width, Clear using the
    ''' second column. In a single-column vertical range both buttons share the cell: a 100-point
    ''' cell gives two 50-point buttons, with Clear starting 50 points further right.
    ''' </summary>
    Private Sub CreateCheckBoxButton(ByVal iName As String, ByVal iText As String, ByVal iRange As Object, ByVal iRow As Integer, ByVal iCol As Integer)
        Dim lRange As Object = Nothing
        If iRange Is Nothing Then
            lRange = Range
        Else
            lRange = iRange
        End If
        Dim lCols As Integer = lRange.Columns.Count
        lRange = lRange.Cells(iRow, 1)
        Dim lTop As Integer = lRange.Top
        Dim lHeight As Integer = lRange.Height
        Dim lLeft As Integer
        Dim lWidth As Integer
        If iCol = 2 And (Me.pDisplayHorizontal OrElse lCols > 1) Then
            lLeft = lRange.Cells(iRow, 2).Left
        Else
            lLeft = lRange.Cells(iRow, 1).Left
        End If
        If Me.pDisplayHorizontal OrElse (lCols > 1) Then
            lWidth = lRange.Cells(iRow, iCol).Width
        Else
            lWidth = lRange.Width / 2
            If iCol = 2 Then
                lLeft += lWidth
            End If
        End If
        Dim lShape As Object = Worksheet.Buttons.Add(lLeft, lTop, lWidth, lHeight)
        With lShape
            ' A fresh GUID-based name keeps Excel shape names unique across redraws; the item
            ' tells its shapes apart by the iName passed below, not by this name.
            .Name = "BEx" & BExGUID.GetGuid25()
            .Caption = iText
            .Text = iText
            ' The aspect ratio is unlocked and the size re-applied, so Excel does not rescale one
            ' side when the other is set.
            .ShapeRange.LockAspectRatio = False
            .Width = lWidth
            .Height = lHeight
            .Top = lTop
            .Left = lLeft
        End With
        Dim lShape2 As BExShape = BExShape.CreateShapeFromExistingExcelObject(lShape, iName, lShape.name, Me)
        oShapeList.Add(lShape2)
        ' Every shape routes clicks to OnIconClick, which leads to OnIconClickThreaded for the
        ' command dispatch.
        AddHandler lShape2.Clicked, AddressOf OnIconClick

    End Sub

    ''' <summary>
    ''' Draws one form checkbox into the cell at (iRow, iCol) when horizontal, or across the whole
    ''' row iRow when vertical. iName is the value key later returned by CheckboxesChecked.
    ''' </summary>
    Private Sub CreateCheckBoxItem(ByVal iName As String, ByVal iText As String, ByVal iChecked As Boolean, ByVal iRange As Object, ByVal iRow As Integer, ByVal iCol As Integer)
        Dim lRange As Object = Nothing
        If iRange Is Nothing Then
            lRange = Range
        Else
            lRange = iRange
        End If
        ''''''''''''''''''''''''''''''''''''''''
        ' Reihe/Spalte setzen des neuen
        ' Checkboxes im Range festlegen
        ' Bzw. die richtige Zelle im Range wählen
        ''''''''''''''''''''''''''''''''''''''''
        If Me.pDisplayHorizontal = True Then
            lRange = lRange.Cells(iRow, iCol)
        Else
            lRange = lRange.Rows(iRow)
        End If
        '''''''''''''''''''''''''''''''''''''''
        ' Up top Left ObjSize setzen
        ''''''''''''''''''''''''''''''''''''''''
        Dim lTop As Integer = lRange.Top
        Dim lLeft As Integer = lRange.Left
        Dim lWidth As Integer = lRange.Width
        Dim lHeight As Integer = lRange.Height
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Im Worksheet selbst .checkBoxes.add() aufrufen und die Postion
        ' übergeben
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim lShape As Object = Worksheet.CheckBoxes.Add(lLeft, lTop, lWidth, lHeight)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Name, Caption usw setzen
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim lText As String = iText.Replace(vbLf, " ").Replace(vbCr, " ")
        With lShape
            .Name = "BEx" & BExGUID.GetGuid25()
            Try
                .Caption = lText
            Catch lError As IndexOutOfRangeException
                ' When Excel rejects the caption, it is retried cut to 32 characters.
                .Caption = lText.Substring(0, 32)
            Catch lError As COMException
                .Caption = lText.Substring(0, 32)
            End Try
            .Text = lText
            ' iChecked comes from matching the member against the current filter values in
            ' CreateCheckBox.
            .Value = iChecked
            .ShapeRange.LockAspectRatio = False
            .Top = lRange.Top
            .Left = lRange.Left
            .Width = lRange.Width
            .Height = lRange.Height
        End With
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' BExShape erzeugen (hinzufügen)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim lShape2 As BExShape = BExShape.CreateShapeFromExistingExcelObject(lShape, iName, lShape.Name, Me)
        ' The shape is added to oShapeList, so DeleteCheckBox, SetCheckBoxVisible and
        ' CheckboxesChecked all find it there.
        oShapeList.Add(lShape2)
        AddHandler lShape2.Clicked, AddressOf OnIconClick
    End Sub 'CreateCheckBoxItem

    ''' <summary>
    ''' Always clears the previous label first, so switching DisplayLabel off also removes an old
    ''' label. The label row address is recorded before the dimension text is written into the first
    ''' cell.
    ''' </summary>
    Private Sub CreateCheckBoxLabel(Optional ByVal iRange As Object = Nothing)
        DeleteCheckBoxLabel()
        If DrawingObjectsProtected Then Return
        If Not pDisplayLabel Then Return
        Dim lRange As Object = Nothing
        If iRange Is Nothing Then
            lRange = Range
        Else
            lRange = iRange
        End If
        pCheckBoxLabelAddress = lRange.Rows(1).Address
        If Not BExDimension Is Nothing Then
            lRange.Cells(1, 1).Value = BExDimension.Text
        End If
        RenderCheckBoxLabelStyle(lRange.Cells(1, 1))
    End Sub 'CreateCheckBoxLabel

    ''' <summary>
    ''' Order matters: the sheet areas are cleared using the recorded addresses before those are
    ''' reset. The click handlers are detached before each shape is deleted. The list is emptied
    ''' last, so the next CreateCheckBox starts without stale shapes.
    ''' </summary>
    Private Sub DeleteCheckBox()
        DeleteLegacyCheckbox()
        ClearAddress(pCheckBoxAddress)
        pCheckBoxAddress = ""
        ClearAddress(RangeAddress)
        DeleteCheckBoxLabel()
        For Each lShape As BExShape In oShapeList
            Try
                RemoveHandler lShape.Clicked, AddressOf OnIconClick
                lShape.Delete(Application)
            Catch ex As COMException
            End Try
        Next lShape
        oShapeList.Clear()
    End Sub 'DeleteCheckBox

    Private Sub DeleteCheckBoxLabel()
        ClearAddress(pCheckBoxLabelAddress)
        pCheckBoxLabelAddress = Nothing
    End Sub 'DeleteCheckBoxLabel

    ''' <summary>
    ''' Removes ActiveX objects whose names start with this item's name or with "K1CB_". Failures on
    ''' single objects are skipped; a failure while enumerating is only traced.
    ''' </summary>
    Private Sub DeleteLegacyCheckbox()
        If Not Worksheet.OLEObjects.Count > 0 Then Return
        Try
            For Each lOLE As Object In Worksheet.OLEobjects
                Try
                    If lOLE.Name.StartsWith(Me.Name) OrElse _
                        lOLE.Name.StartsWith("K1CB_") Then
                        lOLE.Delete()
                    End If
                Catch ex As MissingMemberException
                Catch ex As COMException
                End Try
            Next lOLE
        Catch ex As COMException
            Trace.WriteLine("BExItemCheckBox.DeleteLegacyCheckbox: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads only when pNewResult is set. With an offline provider it returns without clearing
    ''' the flag, so the reload happens once the provider is online again. The member list is
    ''' limited by pNumberOfDisplayedValues and, if it has a SORTCRITERIA column, sorted ascending
    ''' on it and copied into a new table.
    ''' </summary>
    Private Sub GetCheckBoxValues()
        If pNewResult = False Then Return
        If Not DataProvider Is Nothing AndAlso _
            DataProvider.Online = False Then Return
        pCheckBoxValues = Nothing
        If Not BExDimension Is Nothing Then
            Dim lMember As DataTable = BExDimension.GetMemberList(pTextType, pPresentation, pReadMode, pNumberOfDisplayedValues)
            If lMember.Columns.Contains("SORTCRITERIA") Then
                lMember.DefaultView.Sort = "SORTCRITERIA ASC"
                lMember = ConvertTheViewIntoTable(lMember.DefaultView)
            End If
            pCheckBoxValues = lMember
        End If
        pNewResult = False
    End Sub 'GetCheckBoxValues

    ''' <summary>
    ''' Design mode draws nothing. An item without a range removes itself from the application's
    ''' item list instead of drawing.
    ''' </summary>
    Private Sub RenderCheckBox()
        If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Design Then
            Return
        End If
        Dim lRange As Object = Range
        If lRange Is Nothing Then 'without defined range the block is in tabstrip module, hidden in plugin
            Application.Items.Delete(Name)
        Else
            CreateCheckBox(lRange)
        End If
    End Sub 'RenderCheckbox

    Private Sub RenderCheckBoxLabelStyle(ByVal iRange As Object)
        If pDisplayLabel = False Then Return
        iRange.Rows(1).Style = BExFormat.BExStyle.BexAlternateText.ToString
    End Sub 'RenderCheckBoxLabelStyle

    Private Sub RenderCheckBoxLabelStyle()
        If pDisplayLabel = False Then Return
        RenderCheckBoxLabelStyle(Range)
    End Sub 'RenderCheckBoxLabelStyle

    ''' <summary>
    ''' The whole range gets the checkbox style first; the label style is then laid over the first
    ''' row.
    ''' </summary>
    Private Sub RenderCheckBoxStyle(ByVal iRange As Object)
        Dim lRange As Object = Nothing
        If iRange Is Nothing Then
            lRange = Range
        Else
            lRange = iRange
        End If
        lRange.Style = BExFormat.BExStyle.BexCheckBox.ToString
        RenderCheckBoxLabelStyle(lRange)
    End Sub 'RenderCheckBoxStyle

    ''' <summary>
    ''' Shows or hides every shape in oShapeList. The Select compares iVisible with lVisible, which
    ''' is always True, so it only matches when showing. Showing writes the saved snapshot back and
    ''' retakes it. Hiding clears the drawn area, using the item's own range when nothing has been
    ''' drawn yet.
    ''' </summary>
    Private Sub SetCheckBoxVisible(Optional ByVal iVisible As Boolean = True)
        Dim lVisible As Boolean = True
        For Each lShape As BExShape In oShapeList
            Try
                lShape.Control.Visible = iVisible
            Catch ex As COMException
            End Try
        Next lShape
        Select Case iVisible
            Case lVisible
                BExRange.FillRange(Me, RangeAddress, pContent, DisplayFormats)
                pCheckBoxAddress = RangeAddress
                pContent = New BExRange(Range, oShapeList)
                Return
        End Select
        If pCheckBoxAddress = "" Then
            pCheckBoxAddress = RangeAddress
        End If
        ClearAddress(pCheckBoxAddress)
    End Sub 'SetCheckBoxVisible

    ''' <summary>
    ''' Reconnects first when there is no server state, the provider is offline, or a
    ''' single-provider refresh is forced; a failed logon ends the click. It then removes this
    ''' dimension's filter from each target provider. If none holds the dimension, the item's own
    ''' provider becomes the target when its dimension contains key figures. The screen is only
    ''' updated when a filter was actually removed.
    ''' </summary>
    Private Sub btnClear_Clicked()
        Dim lForceDataOnServerRefresh As Boolean = BExUtil.CheckServerSingleDPRefresh()

        If Not (Application.ServerStateExists AndAlso DataProvider.Online) OrElse lForceDataOnServerRefresh Then
            BExConnect.LogOn()
            If CommunicationFactory.Connected Then
                If lForceDataOnServerRefresh Then
                    BExThreads.Process(Me, BExAddInTexts.RefreshThisQuery)
                Else
                    Application.Synchronize = True
                End If
            Else
                Return
            End If
        End If

        If Not Application.ServerStateExists Then
            Return
        End If

        If Me.TargetDataProviders.Count > 0 Then
            Dim lFilterRemoved As Boolean = False
            For Each lDataProvider As BExDataProvider In Me.TargetDataProviders
                If Not lDataProvider Is Nothing Then
                    If Not lDataProvider.Request Is Nothing Then
                        Dim lDimension As BExDimension = lDataProvider.Request.Dimensions(Me.Dimension)
                        If Not lDimension Is Nothing Then
                            lDimension.Filters.RemoveFilter()
                            lFilterRemoved = True
                        End If
                    End If
                End If
            Next
            If Not lFilterRemoved Then
                Dim lBExDimension As BExDimension = DataProvider.Request.Dimensions.Item(Dimension)
                If Not lBExDimension Is Nothing AndAlso lBExDimension.ContainsKeyfigure Then
                    Me.SetTargetDataProvider(DataProvider)
                    lBExDimension.Filters.RemoveFilter()
                    lFilterRemoved = True
                End If
            End If
            If lFilterRemoved Then
                Application.FrontendUpdate()
                Application.Render(Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same connection handling as btnClear_Clicked. The ticked keys are read right after logon,
    ''' before the refresh or synchronisation is started. The keys are set as filter values on this
    ''' dimension in every target provider; an empty selection removes the filter instead.
    ''' </summary>
    Private Sub btnSubmit_Clicked()
        Dim lCheckboxesChecked As ArrayList = Nothing

        Dim lForceDataOnServerRefresh As Boolean = BExUtil.CheckServerSingleDPRefresh()

        If Not (Application.ServerStateExists AndAlso DataProvider.Online) OrElse lForceDataOnServerRefresh Then
            BExConnect.LogOn()
            If CommunicationFactory.Connected Then
                lCheckboxesChecked = CheckboxesChecked

                If lForceDataOnServerRefresh Then
                    BExThreads.Process(Me, BExAddInTexts.RefreshThisQuery)
                Else
                    Application.Synchronize = True
                End If
            Else
                Return
            End If
        End If

        If Not Application.ServerStateExists Then
            Return
        End If

        If Me.TargetDataProviders.Count > 0 Then
            If lCheckboxesChecked Is Nothing Then lCheckboxesChecked = CheckboxesChecked

            Dim lFilterApplied As Boolean = False
            For Each lDataProvider As BExDataProvider In Me.TargetDataProviders
                If Not lDataProvider Is Nothing Then
                    If Not lDataProvider.Request Is Nothing Then
                        Dim lDimension As BExDimension = lDataProvider.Request.Dimensions(Me.Dimension)
                        If Not lDimension Is Nothing Then
                            If lCheckboxesChecked.Count > 0 Then
                                lDimension.Filters.SetFilterValues(lCheckboxesChecked, False, False)
                            Else
                                lDimension.Filters.RemoveFilter()
                            End If
                            lFilterApplied = True
                        End If
                    End If
                End If
            Next
            ' No target held the dimension: the item's own provider is made a target when its
            ' dimension contains key figures, and the method calls itself so the loop runs with
            ' that target.
            If lFilterApplied = False Then
                Dim lBExDimension As BExDimension = DataProvider.Request.Dimensions.Item(Dimension)
                If Not lBExDimension Is Nothing AndAlso lBExDimension.ContainsKeyfigure Then
                    Me.SetTargetDataProvider(DataProvider)
                    btnSubmit_Clicked()
                    Return
                End If
            End If
            Application.FrontendUpdate()
            Application.Render(Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Replaces Excel's context menu with this item's own menu when the clicked range lies inside
    ''' the item's range. If reading Range signals DeleteMe, the item removes itself. Any other
    ''' error cancels the menu and is traced.
    ''' </summary>
    Private Sub oBExApplication_SheetBeforeRightClick(ByVal iSheetName As String, ByVal iRange As Object, ByRef cCancel As Boolean) Handles oBExApplication.SheetBeforeRightClick
        If oIsDeleting Then Return
        Dim lRange As Object
        Try
            lRange = Range
        Catch ex2 As BExItem.DeleteMe
            Application.Items.Delete(Name)
            Return
        Catch ex As Exception
            cCancel = True
            Trace.WriteLine("BExItemCheckBox.Sheet_BeforeRightClick: " & ex.Message)
            Return
        End Try
        Dim lAreaUsed As Boolean = False
        If Not iRange Is Nothing Then
            lAreaUsed = IsSubSet(Range, iRange)
        End If
        If lAreaUsed Then
            Dim lColumn As Integer = iRange.Column - Range.Column + 1
            Dim lRow As Integer = iRange.Row - Range.Row + 1
            Dim lX As Integer = Windows.Forms.Cursor.Position.X
            Dim lY As Integer = Windows.Forms.Cursor.Position.Y
            ' The menu opens at the mouse position, and cCancel keeps Excel's default menu from
            ' appearing as well.
            Dim lShowContextMenu As New BexItemCheckBoxContextMenu(Me)
            If Not iRange Is Nothing Then
                lShowContextMenu.ShowDesignContextMenu(iRange.Areas, lX, lY)
            End If
            cCancel = True
        End If

    End Sub


#End Region 'Functions

End Class 'BExItemCheckbox
