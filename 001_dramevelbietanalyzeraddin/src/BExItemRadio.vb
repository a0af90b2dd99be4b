Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.config
Imports dramevel.bi.et.entities
Imports dramevel.bi.et.Communication
''' <summary>
''' Worksheet item that shows the members of one dimension as option buttons over its range. It can
''' add a label row and an "all" button. A click writes that member as the filter value of the
''' dimension in the target queries and re-renders.
''' </summary>
<CLSCompliant(False)> Public Class BExItemRadio
    Inherits BExExcelItem

#Region "Declarations"
    Private pDimension As String = Nothing
    Private pDisplayAll As Boolean = False
    Private pDisplayHorizontal As Boolean = False
    Private pDisplayLabel As Boolean = False
    Private pNumberOfDisplayedValues As Integer = 20
    Private pPresentation As BExDimension.BExDimensionPresentation = BExDimension.BExDimensionPresentation.TEXT
    Private pReadMode As BExDimension.BExDimensionReadMode = BExDimension.BExDimensionReadMode.D
    Private pTextType As BExDimension.BExDimensionTextType = BExDimension.BExDimensionTextType.DEFAULT

    Private pContent As BExRange = Nothing
    Private pNewResult As Boolean = False
    Private pRadioButtonAddress As String = ""
    Private pRadioButtonLabelAddress As String = Nothing
    Private pRadioButtonValues As DataTable = Nothing
#End Region

#Region "Overridden Methods"

    ''' <summary>
    ''' The context menu offers only Back and BackToStart.
    ''' </summary>
    Public ReadOnly Overrides Property PossibleContextMenuEntries() As BExItemContextMenu.BExEntries()
        Get
            Dim cEntries As New ArrayList()

            cEntries.Add(BExItemContextMenu.BExEntries.Back)

            cEntries.Add(BExItemContextMenu.BExEntries.BackToStart)

            Return CType(cEntries.ToArray(GetType(BExItemContextMenu.BExEntries)), BExItemContextMenu.BExEntries())
        End Get
    End Property

    Protected Overrides ReadOnly Property DesignShapeTemplateName() As String
        Get
            Return BExSharedImageList.FileName(BExSharedImageList.BExImage.RADIO)
        End Get
    End Property

    Protected Overrides ReadOnly Property PropertiesForm() As Form
        Get
            Return New BExItemRadioProperties(Me)
        End Get
    End Property

    Protected Friend ReadOnly Property BExDimension() As BExDimension
        Get
            If DataProvider Is Nothing OrElse DataProvider.Request Is Nothing Then
                Return Nothing
            Else
                Return DataProvider.Request.Dimensions(pDimension)
            End If
        End Get
    End Property

    Protected Friend Property Dimension() As String
        Get
            Return pDimension
        End Get
        Set(ByVal Value As String)
            pDimension = Value
        End Set
    End Property

    Protected Friend Property DisplayAll() As Boolean
        Get
            Return pDisplayAll
        End Get
        Set(ByVal Value As Boolean)
            pDisplayAll = Value
        End Set
    End Property

    Protected Friend Property DisplayHorizontal() As Boolean
        Get
            Return pDisplayHorizontal
        End Get
        Set(ByVal Value As Boolean)
            pDisplayHorizontal = Value
        End Set
    End Property

    Protected Friend Property DisplayLabel() As Boolean
        Get
            Return pDisplayLabel
        End Get
        Set(ByVal Value As Boolean)
            pDisplayLabel = Value
        End Set
    End Property

    Protected Friend Property NumberOfDisplayedValues() As Integer
        Get
            Return pNumberOfDisplayedValues
        End Get
        Set(ByVal Value As Integer)
            pNumberOfDisplayedValues = Value
        End Set
    End Property

    Protected Friend Property Presentation() As BExDimension.BExDimensionPresentation
        Get
            Return pPresentation
        End Get
        Set(ByVal Value As BExDimension.BExDimensionPresentation)
            pPresentation = Value
        End Set
    End Property

    Protected Friend Property ReadMode() As BExDimension.BExDimensionReadMode
        Get
            Return pReadMode
        End Get
        Set(ByVal Value As BExDimension.BExDimensionReadMode)
            pReadMode = Value
        End Set
    End Property

    Protected Friend Property TextType() As BExDimension.BExDimensionTextType
        Get
            Return pTextType
        End Get
        Set(ByVal Value As BExDimension.BExDimensionTextType)
            pTextType = Value
        End Set
    End Property

    ''' <summary>
    ''' Left empty, so this item adds no entries of its own to a standard context menu.
    ''' </summary>
    Protected Overrides Sub CreateStandardContextMenu()

    End Sub

    Protected Overrides Function GetAttributes() As BExDeSer_ItemProp()
        'The return value of this method is an array of BExDeSer_ItemProp containing
        'all property names and values from the creating item.
        'The array will be given to the SetAttributes method (see below) without any further processing
        'or validation. 
        Dim cList As New ArrayList()
        ' The base attributes are optional here. If they cannot be added, this item's own
        ' attributes are still returned.
        Try
            cList.AddRange(MyBase.GetAttributes())
        Catch oEx As ArgumentNullException
            ' throws ArgumentNullException is list(s) is a nullreference or parameter is nullreference
        End Try

        Dim i As New BExDeSer_ItemProp()
        i.Index = 0
        i.Name = "DISPLAY_STYLE"
        ' Booleans are stored as "X" or empty, which is the form SetAttributes compares against.
        i.Value = CStr(IIf(pDisplayHorizontal, "X", ""))
        cList.Add(i)

        i.Index = 0
        i.Name = "DIMENSION"
        i.Value = pDimension
        cList.Add(i)

        i.Index = 0
        i.Name = "MAX_DISPLAY_VALUE"
        i.Value = pNumberOfDisplayedValues.ToString()
        cList.Add(i)

        i.Index = 0
        i.Name = "DISPLAY_LABEL"
        i.Value = CStr(IIf(pDisplayLabel, "X", ""))
        cList.Add(i)

        ' These text values must match the strings in SetAttributes exactly. Any other text reads
        ' back as D.
        i.Index = 0
        i.Name = "READ_MODE"
        Select Case pReadMode
            Case BExDimension.BExDimensionReadMode.M
                i.Value = "Masterdata table (M)"
            Case BExDimension.BExDimensionReadMode.Q
                i.Value = "Posted values (Q)"
            Case Else
                i.Value = "Dimension table (D)"
        End Select
        cList.Add(i)

        i.Index = 0
        i.Name = "PRESENTATION"
        Select Case pPresentation
            Case BExDimension.BExDimensionPresentation.KEY
                i.Value = "KEY"
            Case BExDimension.BExDimensionPresentation.TEXT_KEY
                i.Value = "TEXT_KEY"
            Case BExDimension.BExDimensionPresentation.KEY_TEXT
                i.Value = "KEY_TEXT"
            Case Else
                i.Value = "TEXT"
        End Select
        cList.Add(i)

        i.Index = 0
        i.Name = "TEXTTYPE"
        Select Case pTextType
            Case BExDimension.BExDimensionTextType.[LONG]
                i.Value = "LONG"
            Case BExDimension.BExDimensionTextType.MIDDLE
                i.Value = "MIDDLE"
            Case BExDimension.BExDimensionTextType.SHORT
                i.Value = "SHORT"
            Case Else
                i.Value = "DEFAULT"
        End Select
        cList.Add(i)

        i.Index = 0
        i.Name = "DISPLAY_ALL"
        i.Value = CStr(IIf(pDisplayAll, "X", ""))
        cList.Add(i)

        Return CType(cList.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
    End Function

    Protected Overrides Sub OnDelete()

        Try
            ' DeleteMe only says the item is being removed. It is caught so that the base cleanup
            ' still runs.
            DeleteRadioButton()
        Catch oEx As BExItem.DeleteMe
            ' deleting me, so the radiobutton handling is not needed
        End Try

        MyBase.OnDelete()

    End Sub

    Protected Overrides Sub OnDispose()

        ' Resets every field to the same defaults as the declarations, so a reused instance starts
        ' clean.
        pDimension = Nothing
        pDisplayAll = False
        pDisplayHorizontal = False
        pDisplayLabel = False
        pNumberOfDisplayedValues = 20
        pPresentation = BExDimension.BExDimensionPresentation.TEXT
        pReadMode = BExDimension.BExDimensionReadMode.D
        pTextType = BExDimension.BExDimensionTextType.DEFAULT

        pContent = Nothing
        pNewResult = False
        pRadioButtonAddress = ""
        pRadioButtonLabelAddress = Nothing
        pRadioButtonValues = Nothing

        MyBase.OnDispose()

    End Sub

    Protected Overrides Sub OnF4ValueHelp(ByVal iRange As Object, ByRef cHandled As Boolean)
        MyBase.OnF4ValueHelp(iRange, cHandled)
    End Sub

    'called from the click handler in BExShape stuff as its running in a seperate thread due to multiclick capability
    ' everything changes around this object or other excel values must be synchronized by the created thread
    Protected Overrides Sub OnIconClickThreaded(ByVal iShape As BExShape)
        ' Clicks on buttons that are not on the active sheet are ignored and set no filter.
        If Application.Workbook.Activesheet.Name <> WorksheetName Then Return 'Do not select non-active buttons

        pRadioButton_Clicked(iShape)
    End Sub

    Protected Overrides Sub OnIsInRange(ByRef cIsInRange As Boolean)
        MyBase.OnIsInRange(cIsInRange)
        'no special conditions
    End Sub

    Protected Overrides Sub OnNewLines(ByRef cOk As Boolean, ByVal iParameter As BExParameter)
        MyBase.OnNewLines(cOk, iParameter)

        'no special actions
    End Sub

    Protected Overrides Sub OnNewResultSet()
        ' The flag must be set first, because GetRadioButtonValues returns at once without it.
        pNewResult = True
        GetRadioButtonValues()
    End Sub

    Protected Overrides Sub OnRender(Optional ByVal iForceRendering As Boolean = False)
        RenderRadioButton()
    End Sub

    Protected Overrides Sub OnRenderClearOldRange()
        ' While offline, the rendered buttons and cells are kept, since no new values could be
        ' read to replace them.
        If DataProvider Is Nothing OrElse DataProvider.Online Then
            DeleteRadioButton()
        End If
    End Sub

    Protected Overrides Sub OnRendered(ByVal iItem As BExItem)
        MyBase.OnRendered(iItem)
    End Sub

    Protected Overrides Sub OnSwitchToDesignMode()
        ' With protected drawing objects the shapes cannot be changed, so visibility is left as it
        ' is.
        If DrawingObjectsProtected Then
            Return
        End If
        SetRadioButtonVisible(False)
    End Sub

    Protected Overrides Sub OnSwitchToRuntimeMode()
        If DrawingObjectsProtected Then
            Return
        End If
        SetRadioButtonVisible(True)
    End Sub

    Protected Overrides Sub SetAttributes(ByVal iParameter As BExParameter)
        'Attributes are generic name value pairs of the properties with data type string. Their
        'structure is defined by the addin and only interpreted by the addin. Attributes are
        'final for the addin. They will be taken as given and not changed in any way.
        'On the server side all attributes are merged together as string to one line in rsrverr
        'where the long text is ATTR_CONF. On deserialization the long text from db is split back
        'into the addin name value pairs if the fields don't have leading underscore. Fields with
        'leading underscore are not addin specific, have always a value and will be interpreted by R/3.
        'BExDimension.Attributes are LN_ATTR_DIMENSION (text and code) and LN_ATTR_POSITION (text and code).
        'The original values are kept and always added to the long text again to interpretation in R/3.

        'Attributes can be read using the indexer property of BExParameter. If the attribute is not found
        'String.Empty will be returned.
        'BExParameter is a Dictionary of Dictionaries. It contains a Dictionary for each position and internally
        'calls this Dictionary position. You can get the max position by using LastPos.
        'The first position is 0. If no parameter is given as indexer 0 will be assumed.
        'It is un expensive to read LastPos, but it will decrease the performance if it is called
        'repeatedly (e.g. in for loops).
        MyBase.SetAttributes(iParameter)

        If iParameter("DISPLAY_STYLE") = "X" Then
            pDisplayHorizontal = True
        Else
            pDisplayHorizontal = False
        End If

        If iParameter.Exist("DIMENSION") Then
            Dim sDimension As String = iParameter("DIMENSION")
            ' A changed dimension marks the cached member list as stale, so it is read again.
            If pDimension <> sDimension Then
                pNewResult = True
            End If
            pDimension = sDimension
        End If

        If iParameter("DISPLAY_LABEL") = "X" Then
            pDisplayLabel = True
        Else
            pDisplayLabel = False
        End If

        If iParameter("MAX_DISPLAY_VALUE") <> "" Then
            ' A non-numeric value makes CType throw. An empty value falls back to the default of
            ' 20.
            pNumberOfDisplayedValues = CType(iParameter("MAX_DISPLAY_VALUE"), Integer)
        Else
            pNumberOfDisplayedValues = 20
        End If

        Dim sHelp As String

        sHelp = iParameter("READ_MODE")
        Select Case sHelp
            Case "Masterdata table (M)"
                pReadMode = BExDimension.BExDimensionReadMode.M
            Case "Posted values (Q)"
                pReadMode = BExDimension.BExDimensionReadMode.Q
            Case Else
                pReadMode = BExDimension.BExDimensionReadMode.D
        End Select

        sHelp = iParameter("PRESENTATION")
        Select Case sHelp
            Case "KEY"
                pPresentation = BExDimension.BExDimensionPresentation.KEY
            Case "TEXT_KEY"
                pPresentation = BExDimension.BExDimensionPresentation.TEXT_KEY
            Case "KEY_TEXT"
                pPresentation = BExDimension.BExDimensionPresentation.KEY_TEXT
            Case Else
                pPresentation = BExDimension.BExDimensionPresentation.TEXT
        End Select


        sHelp = iParameter("TEXTTYPE")
        Select Case sHelp
            Case "LONG"
                pTextType = BExDimension.BExDimensionTextType.[LONG]
            Case "MIDDLE"
                pTextType = BExDimension.BExDimensionTextType.MIDDLE
            Case "SHORT"
                pTextType = BExDimension.BExDimensionTextType.SHORT
            Case Else
                pTextType = BExDimension.BExDimensionTextType.DEFAULT
        End Select

        If iParameter("DISPLAY_ALL") = "X" Then
            pDisplayAll = True
        Else
            pDisplayAll = False
        End If

        Dim sParentFixedName As String = Nothing
        ' pContent is built only once. An empty range passes the item Name as the parent fixed
        ' name.
        If pContent Is Nothing Then
            If Range.Value Is Nothing Then
                sParentFixedName = Name
            End If
            pContent = New BExRange(Range, oShapeList, sParentFixedName)
        End If

    End Sub

    Protected Overrides Sub SetDataProvider(ByVal iDataProvider As String)
        MyBase.SetDataProvider(iDataProvider)
    End Sub

    Protected Overrides Sub SetDefaultProperties()
        MyBase.SetDefaultProperties()
    End Sub

#End Region

#Region "Private Methods"

#Region "CreateStuff"

    Private Sub CreateGroupBox(Optional ByVal iRange As Object = Nothing)
        '***** sample for shape handling *****
        'first use the item to find the corresponding excel range
        Dim oTargetRange As Object = Nothing
        If iRange Is Nothing Then
            oTargetRange = Range ' use default 
        Else
            oTargetRange = iRange ' else set a given range (in rendering context this is the new range)
        End If
        Dim nLeft As Integer = CInt(oTargetRange.Left)
        Dim nTop As Integer = CInt(oTargetRange.Top)
        Dim nWidth As Integer = CInt(oTargetRange.Width)
        Dim nHeight As Integer = CInt(oTargetRange.Height)

        'now you can create a shape

        Dim oShape As Object = Worksheet.GroupBoxes.Add(nLeft, nTop, nWidth, nHeight)
        oShape.Name = BExGUID.GetGuid25()
        oShape.Caption = ""
        Try
            oShape.Visible = False
        Catch oCOMEx As COMException
            BExExcelTraceListener.WriteExceptionToTrace(oCOMEx)
        End Try

        ' set the assosiation with the model item stuff
        Dim oNewShape As BExShape = BExShape.CreateShapeFromExistingExcelObject(oShape, Name, CStr(oShape.Name), Me)
        ' add the created shape to the list
        oShapeList.Add(oNewShape)

    End Sub

    Private Sub CreateRadioButton(Optional ByVal iRange As Object = Nothing)
        ' With no provider or while offline, no shapes are built. The range is refilled from the
        ' stored pContent instead.
        If DataProvider Is Nothing OrElse Not DataProvider.Online Then
            BExRange.FillRange(Me, RangeAddress, pContent, DisplayFormats)
            pRadioButtonAddress = RangeAddress
            pContent = New BExRange(Range, oShapeList, Nothing)
            Return
        End If

        'first use the item to find the corresponding excel range
        Dim oTargetRange As Object = Nothing
        If iRange Is Nothing Then
            oTargetRange = Range ' use default 
        Else
            oTargetRange = iRange ' else set a given range (in rendering context this is the new range)
        End If

        'avoid exception if dimension doesnt exist in data provider
        If BExDimension Is Nothing Then Return

        GetRadioButtonValues()
        Dim i As Integer = 0
        Dim j As Integer = 0
        CreateGroupBox(oTargetRange)
        CreateRadioButtonLabel(oTargetRange)
        ' The label uses the first row, so the row counter starts past it before Increase places
        ' the first button.
        If pDisplayLabel Then
            If pDisplayHorizontal Then
                i = 2
            Else
                i = 1
            End If
        End If

        Dim sActiveSelectionValue As String = ""
        ' The enum's zero value stands in for the case where no dimension is found.
        Dim oActiveSelection As BExDimension.BExActiveSelection = 0
        If BExDimension IsNot Nothing Then
            oActiveSelection = BExDimension.ActiveSelection
            sActiveSelectionValue = BExDimension.ActiveSelectionValue
        End If


        If pDisplayAll Then
            ' Increase is called before every button so that each one gets the next free cell.
            BExFilterItemsPropHelper.Increase(j, i, pDisplayHorizontal) 'item needs index for next cell
            Dim blnActive As Boolean
            If BExDimension.ActiveSelection = BExDimension.BExActiveSelection.ALL Then
                blnActive = True
            Else
                blnActive = False
            End If

            ' "!ALL" is the reserved value for the all button, in the same way that "!MUL_SEL" is
            ' reserved for the multiple-selection button.
            Dim sValue As String = "!ALL"

            CreateRadioButtonItem(sValue, BExAddInTexts.All, blnActive, oTargetRange, i, j)

        End If

        If pRadioButtonValues Is Nothing Then
            GetRadioButtonValues()
        End If
        If Not (pRadioButtonValues Is Nothing) Then
            For Each iRow As DataRow In pRadioButtonValues.Rows
                BExFilterItemsPropHelper.Increase(j, i, pDisplayHorizontal) 'item needs index for next cell

                Dim oMember As Object = iRow(pDimension)
                ' The internal key is preferred. The external value is used when the internal key
                ' is empty.
                Dim sValue As String = oMember.CharacteristicValueinternal

                If sValue = "" Then
                    sValue = oMember.CharacteristicValueExternal
                End If
                Dim sDescr As String = Nothing
                If Not BExDimension.IsStructure Then
                    If CType(oMember, BExDimension.CharacteristicValue).ToString Is Nothing Then
                        sDescr = oMember.CharacteristicValueExternal
                    Else
                        sDescr = CType(oMember, BExDimension.CharacteristicValue).ToString
                    End If
                Else
                    sDescr = CType(oMember, BExMember).Text
                End If

                Dim blnActive As Boolean = (oActiveSelection = BExDimension.BExActiveSelection.VALUE AndAlso sActiveSelectionValue = sValue)
                ' A member with an empty key can only be matched against the active selection by
                ' its description.
                If Not blnActive AndAlso sValue = "" Then
                    ' check for null keys
                    blnActive = (oActiveSelection = BExDimension.BExActiveSelection.VALUE AndAlso sActiveSelectionValue = sDescr)
                End If

                CreateRadioButtonItem(sValue, sDescr, blnActive, oTargetRange, i, j)

            Next iRow

            'add radiobutton for multiple selection
            If oActiveSelection = BExDimension.BExActiveSelection.MULTIPLE Then
                BExFilterItemsPropHelper.Increase(j, i, pDisplayHorizontal)
                Dim sValue As String = "!MUL_SEL"
                CreateRadioButtonItem(sValue, BExDimension.GetFilterText(BExFilterHelper.FilterTextType.RadioGroupMultipleSelection), True, oTargetRange, i, j)
            End If

        End If

        ' In vertical layout the range keeps the width of the target range instead of the column
        ' counter.
        If Not pDisplayHorizontal Then
            j = CType(oTargetRange.Columns.Count, Integer)
        End If

        ' AdjustRange always gets at least one row and one column, even with no buttons.
        If i <= 0 Then
            i = 1
        End If

        If j <= 0 Then
            j = 1
        End If


        AdjustRange(oTargetRange, i, j)

        RenderRadioButtonStyle(oTargetRange)
        ' The address is taken after AdjustRange, so DeleteRadioButton later clears the resized
        ' range and not the original one.
        pRadioButtonAddress = oTargetRange.Address
        pContent = New BExRange(oTargetRange, oShapeList, Nothing)

    End Sub

    Private Sub CreateRadioButtonItem(ByVal iName As String, ByVal iText As String, ByVal iChecked As Boolean, ByVal iRange As Object, ByVal iRow As Integer, ByVal iCol As Integer)
        'first use the item to find the corresponding excel range
        Dim oTargetRange As Object = Nothing
        If iRange Is Nothing Then
            oTargetRange = Range ' use default 
        Else
            oTargetRange = iRange ' else set a given range (in rendering context this is the new range)
        End If

        If pDisplayHorizontal Then
            oTargetRange = oTargetRange.Cells(iRow, iCol)
        Else
            oTargetRange = oTargetRange.Rows(iRow)
        End If

        Dim nTop As Integer = CInt(oTargetRange.Top)
        Dim nLeft As Integer = CInt(oTargetRange.Left)
        Dim nWidth As Integer = CInt(oTargetRange.Width)
        Dim nHeight As Integer = CInt(oTargetRange.Height)

        'now you can create a shape
        Dim oShape As Object = Worksheet.OptionButtons.Add(nLeft, nTop, nWidth, nHeight)
        ' Line breaks become spaces so the caption stays on one line.
        Dim sText As String = iText.Replace(Chr(&HA), " ").Replace(Chr(&HD), " ")
        oShape.Name = "BEx" & BExGUID.GetGuid25()
        ' A caption that the option button rejects is retried with its first 32 characters.
        Try
            oShape.Caption = sText
        Catch oOutOfRange As IndexOutOfRangeException
            oShape.Caption = sText.Substring(0, 32)  ' constraint of option buttons
        Catch oCOMEx As COMException
            oShape.Caption = sText.Substring(0, 32)  ' constraint of option buttons
        End Try

        oShape.Text = sText
        oShape.Value = iChecked
        ' Without this, setting Width and Height below could rescale each other.
        oShape.ShapeRange.LockAspectRatio = False

        ' Add received values rounded by CInt. These lines apply the exact cell geometry.
        oShape.Top = oTargetRange.Top
        oShape.Left = oTargetRange.Left
        oShape.Width = oTargetRange.Width
        oShape.Height = oTargetRange.Height

        ' set the assosiation with the model item stuff
        Dim oNewShape As BExShape = BExShape.CreateShapeFromExistingExcelObject(oShape, iName, CStr(oShape.Name), Me)
        ' add the created shape to the list
        oShapeList.Add(oNewShape)
        ' set the event to link the events that are rises from excel to our own stuff
        AddHandler oNewShape.Clicked, AddressOf OnIconClick
    End Sub

    Private Sub CreateRadioButtonLabel(Optional ByVal iRange As Object = Nothing)
        ' The old label is always cleared first, so a label switched off since the last render
        ' does not remain.
        DeleteRadioButtonLabel()

        If DrawingObjectsProtected Then
            Return
        End If

        If Not pDisplayLabel Then
            Return
        End If

        'first use the item to find the corresponding excel range
        Dim oTargetRange As Object = Nothing
        If iRange Is Nothing Then
            oTargetRange = Range ' use default 
        Else
            oTargetRange = iRange ' else set a given range (in rendering context this is the new range)
        End If

        ' The label address is stored so that DeleteRadioButtonLabel can clear exactly this row
        ' later.
        pRadioButtonLabelAddress = oTargetRange.Rows(1).Address

        If Not BExDimension Is Nothing Then
            oTargetRange.Cells(1, 1).Value = BExDimension.Text
        End If

        RenderRadioButtonLabelStyle(oTargetRange)

    End Sub

#End Region

#Region "DeleteStuff"

    Private Sub DeleteGroupBox()
        ' Matches are removed after the loop, because removing them while enumerating would break
        ' the enumeration.
        Dim oList As New ArrayList(oShapeList.Count)
        For Each oShape As BExShape In oShapeList
            ' The group box is registered under the item Name, while buttons are registered under
            ' their member value.
            If oShape.Name = Name Then
                ' enabling remove it from Collection
                Try
                    RemoveHandler oShape.Clicked, AddressOf OnIconClick
                    oShape.Delete(Application)
                Catch oCOMEx As COMException
                End Try
                oList.Add(oShape)
            End If
        Next
        For Each oShape As BExShape In oList
            oShapeList.Remove(oShape)
        Next
    End Sub

    ' delete the icon with help of the created BExshape List
    Private Sub DeleteRadioButton()
        ' Both the last rendered address and the current range are cleared, because the range may
        ' have been resized or moved since.
        DeleteLegacyRadioButton()

        ClearAddress(pRadioButtonAddress, True, True)
        pRadioButtonAddress = ""

        ClearAddress(RangeAddress, True, True)

        DeleteRadioButtonLabel()

        For Each oShape As BExShape In oShapeList
            Try
                RemoveHandler oShape.Clicked, AddressOf OnIconClick
                oShape.Delete(Application)
            Catch oCOMEx As COMException
            End Try
        Next
        ' The list is emptied even for shapes whose COM delete failed, so they are not handled
        ' again.
        oShapeList.Clear() ' empties the list

    End Sub

    Private Sub DeleteRadioButtonLabel()
        ClearAddress(pRadioButtonLabelAddress, True, True)
        pRadioButtonLabelAddress = Nothing

    End Sub

    Private Sub DeleteLegacyRadioButton()
        If Not Worksheet.OLEObjects.Count > 0 Then
            Return
        End If
        Try
            For Each iOLE As Object In Worksheet.OLEobjects
                Try
                    ' Older controls are matched by prefix: either the item name or "K1RD_".
                    If iOLE.Name.StartsWith(Name) OrElse iOLE.Name.StartsWith("K1RD_") Then
                        iOLE.Delete()
                    End If
                Catch oEx As MissingMemberException
                    'should not be necessary but suppress errors which arise in some scenarios 
                    'e.g. EnjoyChartObjects
                Catch oCOMEx As COMException
                    'should not be necessary but suppress errors which arise in some scenarios 
                    'e.g. EnjoyChartObjects
                End Try
            Next iOLE
        Catch oCOMEx As COMException
            Trace.WriteLine("BExItemRadio.DeleteLegacyRadioButton: " & oCOMEx.Message)
        End Try
    End Sub

#End Region

#Region "RenderThings"

    Private Sub GetRadioButtonValues()
        ' The member list is cached and read again only after a new result set or a changed
        ' dimension.
        If Not pNewResult Then
            Return
        End If

        ' While offline, the cached values are kept, because no member list can be read.
        If DataProvider IsNot Nothing AndAlso Not DataProvider.Online Then
            Return
        End If
        pRadioButtonValues = Nothing

        If BExDimension IsNot Nothing Then
            Dim oValueList As DataTable = BExDimension.GetMemberList(pTextType, pPresentation, pReadMode, pNumberOfDisplayedValues)
            ' When a sort column is present, members are displayed in its ascending order.
            ' Otherwise they keep the order in which they were returned.
            If oValueList.Columns.Contains("SORTCRITERIA") Then  ' sort table for display 
                oValueList.DefaultView.Sort = "SORTCRITERIA ASC"
                oValueList = ConvertTheViewIntoTable(oValueList.DefaultView)
            End If
            pRadioButtonValues = oValueList
        End If
        ' The flag is cleared even if the dimension is missing. The list then stays Nothing until
        ' the next new result.
        pNewResult = False

    End Sub

    Private Sub RenderRadioButton()
        ' In design mode no buttons are rendered.
        If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Design Then
            Return
        End If

        ' get the first range of the item
        Dim oRange As Object = Range
        ' An item without a range removes itself.
        If oRange Is Nothing Then
            Application.Items.Delete(Name)
            Return
        End If
        CreateRadioButton(oRange)
    End Sub

    Private Sub RenderRadioButtonLabelStyle(ByVal iRange As Object)
        If Not pDisplayLabel Then
            Return
        End If
        iRange.Rows(1).Style = BExFormat.BExStyle.BExItemLabel.ToString
    End Sub

    Private Sub RenderRadioButtonLabelStyle()
        If Not pDisplayLabel Then
            Return
        End If
        RenderRadioButtonLabelStyle(Range)
    End Sub

    Private Sub RenderRadioButtonStyle(ByVal iRange As Object)
        Dim oRange As Object = Nothing
        If iRange Is Nothing Then
            oRange = Range ' use default 
        Else
            oRange = iRange ' else set a given range (in rendering context this is the new range)
        End If

        oRange.Style = BExFormat.BExStyle.BExItemInput.ToString
        RenderRadioButtonLabelStyle(oRange)
    End Sub


    Private Sub SetRadioButtonVisible(Optional ByVal iVisible As Boolean = True)
        Dim blnActive As Boolean = True

        For Each radioButtonShape As BExShape In oShapeList
            Try
                radioButtonShape.Control.Visible = iVisible
            Catch oCOMEx As COMException
            End Try
        Next

        ' blnActive is True, so the first case handles showing: the range is refilled from
        ' pContent. Hiding clears the range instead.
        Select Case iVisible
            Case blnActive

                BExRange.FillRange(Me, RangeAddress, pContent, DisplayFormats)
                pRadioButtonAddress = RangeAddress
                pContent = New BExRange(Range, oShapeList, Nothing)

            Case Else
                ' If nothing has been rendered yet, the item's own range is what gets cleared.
                If pRadioButtonAddress = "" Then
                    pRadioButtonAddress = RangeAddress
                End If
                ClearAddress(pRadioButtonAddress, True, True)  'delete the old range, its formats and values
        End Select
    End Sub

#End Region

#End Region

#Region "Events"

#Region "BExApplication"

    'we need for this event the capabilities to set the cancel attributes - so we need to many parameters for direct implementation in the class
    'so we use the BeforeRightClick Handler (ignore the activate handler 
    Private Sub oBExApplication_SheetBeforeRightClick(ByVal iSheetName As String, ByVal iRange As Object, ByRef cCancel As Boolean) Handles oBExApplication.SheetBeforeRightClick
        'the excel one is expensive - suppress it by code and display the bex one
        'catch the event and show our bex context menu
        If oIsDeleting Then
            Return
        End If
        Try
            Dim oIsInRange As Boolean = False
            If Not iRange Is Nothing Then
                ' Only right-clicks inside the item's range are handled here.
                oIsInRange = IsSubSet(Range, iRange)
            End If

            If oIsInRange Then 'only in range
                If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Design Then
                    Dim oContextMenu As New BExItemGridContextMenu(Me)
                    Dim x As Integer = CType(Cursor.Position.X, Integer)
                    Dim y As Integer = CType(Cursor.Position.Y, Integer)
                    If Not iRange Is Nothing Then
                        oContextMenu.ShowDesignContextMenu(CType(iRange.Areas, Object), x, y)
                    End If
                End If

                ' Inside the range, the Excel menu is always cancelled. The design menu is shown
                ' only in design mode.
                cCancel = True
            End If

        Catch oEx As System.IndexOutOfRangeException
            Trace.WriteLine("BExItemRadio.oBExApplication_SheetBeforeRightClick: " & oEx.Message)
        Catch oDEx As BExItem.DeleteMe
            ' DeleteMe from within the handler means the item must be removed from the
            ' application.
            Application.Items.Delete(Name)
        Catch oEx As Exception
            ' On any other error the Excel menu is still suppressed.
            cCancel = True
            Trace.WriteLine("BExItemRadio.Sheet_BeforeRightClick: " & oEx.Message)
        End Try

    End Sub

#End Region

#Region "Buttons"

    ' Handels the RadioButton pressed event - if an event comes the support to refresh the underlying model must be given here
    ' this is done by calling the defined methods on the modelitem 
    'Multiclick capabilites must be supported by the application
    Private Sub pRadioButton_Clicked(ByVal iShape As BExShape)
        'get context - is any filter selected
        ' find which selection is done
        ' do refresh as required (expensive actions must be wrapped in application.synchronize by selfhandling startstop.synchronize
        Dim b As Boolean = BExUtil.CheckServerSingleDPRefresh()
        ' A logon is needed when there is no server state or the provider is offline, or when the
        ' single-provider check is set. If the logon fails, the click sets no filter.
        If Not (Application.ServerStateExists AndAlso DataProvider.Online) OrElse b Then
            BExConnect.LogOn()
            If CommunicationFactory.Connected Then
                If b Then
                    ' With the check set, only this query is refreshed. Otherwise the application
                    ' is synchronized.
                    BExThreads.Process(Me, BExAddInTexts.RefreshThisQuery)
                Else
                    Application.Synchronize = True
                End If
            Else
                Exit Sub
            End If
        End If

        If Not Application.ServerStateExists Then
            Return
        End If

        ' Fix of wrong command e.g. triggered by multiple click
        If iShape.Command = "!MUL_SEL" Then
            Exit Sub
        End If

        Dim lSuccess As Boolean = False

        ''''' Multiquery Support
        For Each dp As BExDataProvider In TargetDataProviders
            Dim oTargetDimension As BExDimension = dp.Request.Dimensions(Dimension)
            ' Radio buttons are a single value selection and therefore do not use the MultiValueDialog,
            ' which would need a multiple implementation in the dialog.
            If oTargetDimension IsNot Nothing Then
                oTargetDimension.Filters.SetFilterValue(iShape.Command)
                lSuccess = True
            End If
        Next
        ' When no target has the dimension, the item's own provider is used, but only if the
        ' dimension contains a key figure. That provider then becomes the target.
        If Not lSuccess Then
            Dim oDimension As BExDimension = Nothing
            If Not DataProvider Is Nothing Then
                oDimension = DataProvider.Request.Dimensions(Dimension)
            End If
            If Not oDimension Is Nothing Then
                If oDimension.ContainsKeyfigure Then
                    SetTargetDataProvider(DataProvider)
                    oDimension.Filters.SetFilterValue(iShape.Command)
                    lSuccess = True
                End If
            End If
        End If

        ' The front end is updated and the item re-rendered only after all filters have been set,
        ' so the refresh sees them together.
        Application.FrontendUpdate(False, False, Nothing)
        Application.Render(Nothing, BExApplication.BExRenderMode.HandleSubrequest, Nothing)  ' user tooks some effort for the request - we reduce the rm

    End Sub

#End Region

#End Region

End Class
