' Edits the display properties of one characteristic (a BExDimension) on three tabs: general
' presentation, sorting and result settings, displayed attributes, and hierarchy with node types.
' The constructor resolves the dimension from its data provider's request. Init then sets the
' static texts, icons, help and tooltips, and SetProperties fills every combo box and list box
' from a DataTable whose columns are named by the cColumn constants. Selections made in these
' controls reach the dimension only when OK runs ApplyProperties, which reads the tables and
' selected values back and calls the dimension's setters, either directly or through BExThreads.
' Attributes move between the pool and the displayed list by button, context menu or drag and drop
' through HelperListBox.
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.Communication.BExURLServices

Public Class BExHWindCharacteristicProperties
	Inherits System.Windows.Forms.Form

#Region "Declaration"
	'Private Variables
	Private Const cColumnKey As String = "Key"
	Private Const cColumnText As String = "Text"
    Private Const cColumnName As String = "Name"
    Private Const cColumnPresentation As String = "Presentation"
    Private Const cColumnTextType As String = "TextType"

    ''' <summary>
    ''' The dimension that every read and write on this form goes to. The constructor takes it from
    ''' the data provider's request rather than using the object it was passed.
    ''' </summary>
    Private pDimension As BExDimension
	''' <summary>
	''' Set by a single left mouse-down on either attribute list and cleared by the next mouse move
	''' or any move button, so each press starts at most one drag.
	''' </summary>
	Private pDragStart As Boolean
	''' <summary>
	''' When True, OK applies the properties on the calling thread instead of handing
	''' ApplyProperties to BExThreads.Process.
	''' </summary>
	Private pNoNewThread As Boolean

    Private WithEvents pMe As BExHWindCharacteristicProperties

#End Region

#Region "Inner Classes"
    ''' <summary>
    ''' Payload passed through DoDragDrop: the list box the drag started from, the bound row under
    ''' the selection, and the item index under the mouse. lbx_DragDrop accepts only data of this
    ''' type.
    ''' </summary>
    Private Class DragContext
        Public ListBox As System.Windows.Forms.ListBox
        Public Attribute As DataRow
        Public Index As Integer
    End Class

    ''' <summary>
    ''' Context menu entry that carries the attribute it was built for and the action to take.
    ''' ctmChaMenuItem_Click can then dispatch on pCommand without looking up the attribute again.
    ''' </summary>
    Private Class AttributeMenuItem : Inherits MenuItem
        Enum BExCommand As Integer
            DisplayAttributeProperties
            DisplayAttribute
            HideAttribute
        End Enum

        Public pAttribute As BExAttribute
        Public pCommand As BExCommand

        Public Sub New(ByVal iAttribute As BExAttribute, ByVal iCommand As BExCommand, ByVal iText As String)
            MyBase.New(iText)

            pAttribute = iAttribute
            pCommand = iCommand
        End Sub
    End Class

    ''' <summary>
    ''' Context menu entry for the node type list. It has a single command, which opens the node
    ''' type properties.
    ''' </summary>
    Private Class NodeTypeMenuItem : Inherits MenuItem
        Enum BExCommand As Integer
            DisplayNodetypeProperties
        End Enum

        Public pNodeType As BExNodeType
        Public pCommand As BExCommand

        Public Sub New(ByVal iNodetype As BExNodeType, ByVal iCommand As BExCommand, ByVal iText As String)
            MyBase.New(iText)

            pNodeType = iNodetype
            pCommand = iCommand
        End Sub
    End Class

#End Region

#Region "Properties"
    ''' <summary>
    ''' Builds the label shown for an attribute and returns an empty string for Nothing. With
    ''' technical names on, text "Region" and name "REGION" give "Region[REGION]" with no space.
    ''' With them off, only the text is returned.
    ''' </summary>
    Private ReadOnly Property AttributeText(ByVal iAttribute As BExAttribute) As String
        Get
            If (iAttribute Is Nothing) Then Return ""
            If BExConnect.DisplayTechnicalNames Then
                Return iAttribute.Text + "[" + iAttribute.AttributeName + "]"
            Else
                Return iAttribute.Text
            End If
        End Get
    End Property

    ''' <summary>
    ''' Looks the attribute up by name on the given dimension, then formats it through the overload
    ''' above. A missing dimension gives an empty string.
    ''' </summary>
    Private ReadOnly Property AttributeText(ByVal iDimension As BExDimension, ByVal iAttributeName As String) As String
        Get
            If (iDimension Is Nothing) Then Return ""
            Return AttributeText(iDimension.Attributes.Item(iAttributeName))
        End Get
    End Property

    Private ReadOnly Property AttributeText(ByVal iAttributeName As String) As String
        Get
            Return AttributeText(pDimension, iAttributeName)
        End Get
    End Property

    ''' <summary>
    ''' Same format as the attribute label, but it uses the dimension's InfoObject as the technical
    ''' part. For example, "Customer[CUSTOMER]".
    ''' </summary>
    Private ReadOnly Property DimensionText(ByVal iDimension As BExDimension) As String
        Get
            If (iDimension Is Nothing) Then Return ""
            If BExConnect.DisplayTechnicalNames Then
                Return iDimension.Text & "[" + iDimension.InfoObject + "]"
            Else
                Return iDimension.Text
            End If
        End Get
    End Property

    Private ReadOnly Property DimensionText() As String
        Get
            Return DimensionText(pDimension)
        End Get
    End Property

    ''' <summary>
    ''' Joins the hierarchy text, then " [name]" when technical names are on, then " {version}" when
    ''' a version is set, then " (date)" when DateTo is non-empty and differs from the literal
    ''' compared here. For example, text "Sales", name "H1", version "A" and technical names on give
    ''' "Sales [H1] {A}".
    ''' </summary>
    Private ReadOnly Property HierarchyText(ByVal iHierarchy As BExHierarchy) As String
        Get
            If (iHierarchy Is Nothing) Then Return ""
            Dim VersionText As String = IIf(iHierarchy.Version <> "", " {" + iHierarchy.Version + "}", "")
            ' DateToDate supplies the displayed date, while the raw DateTo string only decides
            ' whether the part appears.
            Dim DateToText As String = IIf(iHierarchy.DateTo <> "99991231" AndAlso iHierarchy.DateTo <> "", " (" + iHierarchy.DateToDate.ToString + ")", "")
            Dim TechnicalNameText As String = IIf(BExConnect.DisplayTechnicalNames, " [" + iHierarchy.Name + "]", "")
            Return iHierarchy.Text + TechnicalNameText + VersionText + DateToText
        End Get
    End Property

    ''' <summary>
    ''' Key-based overloads used by SetTechnicalNames and the node type tooltip, which hold only
    ''' keys in their tables. An unknown key is formatted through the object overload with whatever
    ''' Item returns.
    ''' </summary>
    Private ReadOnly Property HierarchyText(ByVal iDimension As BExDimension, ByVal iHierarchyKey As String) As String
        Get
            If (iDimension Is Nothing) Then Return ""
            Return HierarchyText(iDimension.Hierarchies.Item(iHierarchyKey))
        End Get
    End Property

    Private ReadOnly Property HierarchyText(ByVal iHierarchyKey As String) As String
        Get
            Return HierarchyText(pDimension, iHierarchyKey)
        End Get
    End Property

    ''' <summary>
    ''' Node type label with a space before the bracket, unlike the attribute label. There is no
    ''' Nothing check here, so callers pass a node type taken from the dimension's own collection.
    ''' </summary>
    Private ReadOnly Property NodeTypeText(ByVal iNodeType As BExNodeType) As String
        Get
            If BExConnect.DisplayTechnicalNames Then
                Return iNodeType.Text + " [" + iNodeType.Name + "]"
            Else
                Return iNodeType.Text
            End If
        End Get
    End Property

    Private ReadOnly Property NodeTypeText(ByVal iDimension As BExDimension, ByVal iNodeName As String) As String
        Get
            If (iDimension Is Nothing) Then Return ""
            Return NodeTypeText(iDimension.NodeTypes.Item(iNodeName))
        End Get
    End Property

    Private ReadOnly Property NodeTypeText(ByVal iNodeName As String) As String
        Get
            Return NodeTypeText(pDimension, iNodeName)
        End Get
    End Property

    ''' <summary>
    ''' Combines the base presentation chosen in drdnPresentation with the text type chosen in
    ''' drdnTextType into the single compound presentation that the dimension accepts. Each of text,
    ''' key and keyToText is paired with each of the four text types. For example, key combined with
    ''' textTechnicalname gives keyTextTechnicalname.
    ''' </summary>
    Private ReadOnly Property PresentationTextType(ByVal iPresentation As BExDimension.BExDimensionPresentation, ByVal iTextType As BExDimension.BExDimensionTextType) As BExDimension.BExDimensionPresentation
        Get
            ' If a text type matches none of the inner cases, nothing is assigned and the enum's
            ' default value is returned.
            Select Case iPresentation
                Case BExDimension.BExDimensionPresentation.text
                    Select Case iTextType
                        Case BExDimension.BExDimensionTextType.technicalname
                            PresentationTextType = BExDimension.BExDimensionPresentation.text
                        Case BExDimension.BExDimensionTextType.text
                            PresentationTextType = BExDimension.BExDimensionPresentation.technicalnameText
                        Case BExDimension.BExDimensionTextType.textTechnicalname
                            PresentationTextType = BExDimension.BExDimensionPresentation.textTechnicalname
                        Case BExDimension.BExDimensionTextType.technicalnameText
                            PresentationTextType = BExDimension.BExDimensionPresentation.textTechnicalnameText
                    End Select

                Case BExDimension.BExDimensionPresentation.key
                    Select Case iTextType
                        Case BExDimension.BExDimensionTextType.technicalname
                            PresentationTextType = BExDimension.BExDimensionPresentation.key
                        Case BExDimension.BExDimensionTextType.text
                            PresentationTextType = BExDimension.BExDimensionPresentation.keyTechnicalname
                        Case BExDimension.BExDimensionTextType.textTechnicalname
                            PresentationTextType = BExDimension.BExDimensionPresentation.keyTextTechnicalname
                        Case BExDimension.BExDimensionTextType.technicalnameText
                            PresentationTextType = BExDimension.BExDimensionPresentation.keyTechnicalnameText
                    End Select

                Case BExDimension.BExDimensionPresentation.keyToText
                    Select Case iTextType
                        Case BExDimension.BExDimensionTextType.technicalname
                            PresentationTextType = BExDimension.BExDimensionPresentation.keyToText
                        Case BExDimension.BExDimensionTextType.text
                            PresentationTextType = BExDimension.BExDimensionPresentation.keyToTextTechnicalname
                        Case BExDimension.BExDimensionTextType.textTechnicalname
                            PresentationTextType = BExDimension.BExDimensionPresentation.keyToTextTextTechnicalname
                        Case BExDimension.BExDimensionTextType.technicalnameText
                            PresentationTextType = BExDimension.BExDimensionPresentation.keyToTextTechnicalnameText
                    End Select

                ' textToKey ignores the text type, which is why
                ' drdnPresentation_SelectedIndexChanged disables drdnTextType for it.
                Case BExDimension.BExDimensionPresentation.textToKey
                    PresentationTextType = BExDimension.BExDimensionPresentation.textToKey

                ' Every other base presentation, including technicalname, maps to technicalname
                ' regardless of the text type. This also matches the disabled text type box.
                Case Else
                    PresentationTextType = BExDimension.BExDimensionPresentation.technicalname
            End Select
        End Get
    End Property
#End Region

#Region "Friend Construction Functions"
    ''' <summary>
    ''' Optional iNoNewThread is stored and decides later, in btnOk_Click, whether changes are
    ''' applied synchronously.
    ''' </summary>
    Friend Sub New(ByVal iDimension As BExDimension, Optional ByVal iNoNewThread As Boolean = False)
        MyBase.New()
        'Aufruf der Windows Form-Designer-Unterstützung
        InitializeComponent()
        Constructor(iDimension, iNoNewThread)
    End Sub

    ''' <summary>
    ''' Runs in a fixed order. The data provider's frontend is updated and the dimension is resolved
    ''' before anything reads pDimension. Handlers are registered before SetProperties, so
    ''' population can trigger them, and SetProperties must come after Init because it overwrites
    ''' parts of the window text and tooltips.
    ''' </summary>
    Private Sub Constructor(ByVal iDimension As BExDimension, Optional ByVal iNoNewThread As Boolean = False)
        ' Get the right dimension object because everybody is working with the current request instead of 
        ' devloping a deep copy concept of any object.
        ' The reference of the active dimension stays in the 1st element of the collection of the new requests dimension
        Dim cBExDataprovider As BExDataProvider = iDimension.Request.DataProvider

        ' Called with the arguments False and True before the dimension is looked up.
        cBExDataprovider.Application.FrontendUpdate(False, True)

        ' The passed dimension is used only to reach the request and its InfoObject. Everything
        ' afterward works on the instance held in the data provider's request.
        pDimension = cBExDataprovider.Request.Dimensions.Item(iDimension.InfoObject)

        pNoNewThread = iNoNewThread
        pMe = Me


        ' Registered before SetProperties fills the combo boxes. SetTechnicalNames, the last step
        ' of SetProperties, detaches and reattaches these handlers around its own table rewrites.
        RegisterEvents()
        Init()
        SetProperties(pDimension)
    End Sub
#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Writes the form state back tab by tab. General comes first, so sorting is applied before
    ''' attribute visibility and hierarchy state change.
    ''' </summary>
    Private Sub ApplyProperties()
        ApplyPropertiesTabGeneral()
        ApplyPropertiesTabAttributes()
        ApplyPropertiesTabHierarchy()
    End Sub

    ''' <summary>
    ''' Starts from text and technicalname as defaults when a combo box has no selection. The two
    ''' selections are then combined by PresentationTextType into one presentation value.
    ''' </summary>
    Private Sub ApplyPropertiesTabGeneral()
        Dim cPresentation As BExDimension.BExDimensionPresentation = BExDimension.BExDimensionPresentation.text
        Dim cTextType As BExDimension.BExDimensionTextType = BExDimension.BExDimensionTextType.technicalname

        ' Get current selected presentation and texttype
        If Not drdnPresentation Is Nothing AndAlso Not drdnPresentation.SelectedValue Is Nothing Then
            ' SelectedValue comes from the enum-typed Key column of the bound table, so it
            ' converts directly to the enum.
            cPresentation = CType(drdnPresentation.SelectedValue, BExDimension.BExDimensionPresentation)
        End If
        If Not drdnTextType Is Nothing AndAlso Not drdnTextType.SelectedValue Is Nothing Then
            cTextType = CType(drdnTextType.SelectedValue, BExDimension.BExDimensionTextType)
        End If

        ' Translate pres and tex
        cPresentation = PresentationTextType(cPresentation, cTextType)

        ' Apply translated presentation
        pDimension.SetPresentation(cPresentation)

        ' Sorting is sent only when a sort type is selected. A manual sort sends nothing, a
        ' hierarchic sort with the hierarchy checkbox on is sent as datadefault, and datadefault
        ' with the checkbox off is replaced by the dimension's current sort type.
        If Not drdnSortType Is Nothing AndAlso Not drdnSortType.SelectedValue Is Nothing Then
            Dim cSortCriteria As BExDimension.BExSortType = BExDimension.BExSortType.datadefault
            cSortCriteria = CType(drdnSortType.SelectedValue, BExDimension.BExSortType)
            Select Case cSortCriteria
                Case BExDimension.BExSortType.manual

                Case BExDimension.BExSortType.hierarchic
                    If cbxHierarchyActive.Checked = True Then cSortCriteria = BExDimension.BExSortType.datadefault

                Case BExDimension.BExSortType.datadefault
                    If cbxHierarchyActive.Checked = False Then cSortCriteria = pDimension.SortType
            End Select

            ' Direction defaults to ascending, and the sort object stays Nothing when no sort
            ' object is selected.
            If cSortCriteria <> BExDimension.BExSortType.manual Then
                Dim cSortDirection As BExDimension.BExSortDirection = BExDimension.BExSortDirection.ascending
                If Not drdnSortDirection Is Nothing AndAlso Not drdnSortDirection.SelectedValue Is Nothing Then
                    cSortDirection = CType(drdnSortDirection.SelectedValue, BExDimension.BExSortDirection)
                End If

                Dim cSortObject As String = Nothing
                If Not drdnSortObject Is Nothing AndAlso Not drdnSortObject.SelectedValue Is Nothing Then
                    ' The characteristic's own entry, keyed by its InfoObject, is sent as an empty
                    ' string, which is the form SetSortObject reads back as "sort by the
                    ' characteristic".
                    If drdnSortObject.SelectedValue.ToString = pDimension.InfoObject Then
                        cSortObject = ""
                    Else
                        cSortObject = drdnSortObject.SelectedValue.ToString
                    End If
                End If

                pDimension.Sort(cSortCriteria, cSortDirection, cSortObject)
            End If
        End If

        If Not drdnSuppressResultRow Is Nothing AndAlso Not drdnSuppressResultRow.SelectedValue Is Nothing Then
            pDimension.SetResultSuppression(CType(drdnSuppressResultRow.SelectedValue, BExDimension.BExSuppressResult))
        End If

        If Not drdnResultAccess Is Nothing AndAlso Not drdnResultAccess.SelectedValue Is Nothing Then
            pDimension.SetResultAccessMode(CType(drdnResultAccess.SelectedValue, BExDimension.BExResultSetAcessMode))
        End If

        ' The details checkbox is written even when SetProperties has hidden it, so it sends the
        ' value the dimension started with.
        pDimension.SetDetailOnSelection(cbxDetailsOnSelection.Checked)

        pDimension.SetCumulation(cbxCumulation.Checked)
    End Sub

    ''' <summary>
    ''' Hides every attribute left in the pool, then walks the displayed list and gives each
    ''' attribute its 1-based list position. Nothing is done if the dimension has no attributes,
    ''' since that tab was removed.
    ''' </summary>
    Private Sub ApplyPropertiesTabAttributes()
        ' No Attributes
        If Not pDimension.Attributes.Count > 0 Then Exit Sub

        Dim cDataTable As DataTable

        ' Remove all attributes that are not displayed any more
        If Not lbxAttributePool.DataSource Is Nothing Then
            ' The pool table holds the attributes the user wants hidden. Only attributes that are
            ' still visible get the SetVisibility(False) call.
            cDataTable = DirectCast(lbxAttributePool.DataSource, DataTable)

            Dim cDataRow As DataRow
            Dim cAttribute As BExAttribute
            For Each cDataRow In cDataTable.Rows
                cAttribute = pDimension.Attributes.Item(CStr(cDataRow(cColumnName)))
                If cAttribute.Visible = True Then
                    cAttribute.SetVisibility(False)
                End If
            Next
        End If

        ' Check if positioning changed. The second loop through the list has to be done
        ' Since an hiding and reshowing of an attribute can result to wrong positioning.
        ' Thus the first loop might lead to double positions, which should be performed
        ' a second time to setallpositions
        If Not lbxDisplayedAttributes.DataSource Is Nothing Then
            ' cCounter is the 1-based row number and becomes the attribute position. For example,
            ' with rows [B, A] where A currently has Position 1, A is on row 2, so it gets
            ' SetPresentation(..., 2).
            cDataTable = DirectCast(lbxDisplayedAttributes.DataSource, DataTable)
            Dim cCounter As Integer = 0
            For Each cDataRow As DataRow In cDataTable.Rows
                cCounter += 1

                ' Check that attribute is still displayed 
                ' newlist will be empty if no attribute is displayed and no attribute will be removed from the datagrid
                ' The column is not empty if no attribute is displayed (namely total, result, other)
                Dim cAttribute As BExAttribute = pDimension.Attributes.Item(CStr(cDataRow(cColumnName)))
                Dim cPresentation As BExAttribute.BExPresentation = CType(cDataRow(cColumnPresentation), BExAttribute.BExPresentation)
                Dim cTextType As BExDimension.BExDimensionTextType = CType(cDataRow(cColumnTextType), BExDimension.BExDimensionTextType)
                Dim cPosition As Integer = cAttribute.Position
                ' Presentation and text type come from the row, so values changed in the
                ' attribute's own properties window through that row are sent here together with
                ' the new position.
                If cAttribute.Presentation <> cPresentation Or cAttribute.TextType <> cTextType Or cPosition <> cCounter Then
                    cAttribute.SetPresentation(cPresentation, cTextType, cCounter)
                Else
                    ' An unchanged attribute may have been hidden by the pool loop earlier or may
                    ' come from the pool, so it is made visible explicitly.
                    If cAttribute.Visible = False Then cAttribute.SetVisibility(True)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The tab is removed again when there are no hierarchies, matching what SetHierarchies does
    ''' when the form opens.
    ''' </summary>
    Private Sub ApplyPropertiesTabHierarchy()
        If pDimension.Hierarchies.Count <= 0 Then
            tabCtrlProperties.TabPages.Remove(tabHierarchy)
            Exit Sub
        End If

        ' A different hierarchy is switched with SetHierarchy and the checkbox state. The same
        ' hierarchy only changes its active state when the checkbox differs from HierarchyActive.
        If Not drdnHierarchies Is Nothing AndAlso Not drdnHierarchies.SelectedValue Is Nothing Then
            Dim cNewHierarchy As BExHierarchy = pDimension.Hierarchies.Item(CStr(drdnHierarchies.SelectedValue))

            If Not cNewHierarchy Is Nothing Then
                ' Check if another hierarchy is selected
                If Not cNewHierarchy Is pDimension.CurrentHierarchy Then
                    ' Comparison is by reference against CurrentHierarchy. This relies on
                    ' Hierarchies.Item returning the same instance that the dimension holds as
                    ' current.
                    cNewHierarchy.SetHierarchy(cbxHierarchyActive.Checked)
                ElseIf pDimension.HierarchyActive <> cbxHierarchyActive.Checked Then
                    ' Same hierarchy, only activation changed
                    If cbxHierarchyActive.Checked Then
                        pDimension.SetHierarchyState(BExDimension.BExHierarchyState.active)
                    Else
                        pDimension.SetHierarchyState(BExDimension.BExHierarchyState.inactive)
                    End If
                End If

                ' set objectliste of node types
                If cbxHierarchyActive.Checked Then
                    Dim cDataTable As DataTable
                    Dim cDataRow As DataRow
                    Dim cNodeType As BExNodeType
                    Dim cPresentation As BExDimension.BExDimensionPresentation
                    Dim cTextType As BExDimension.BExDimensionTextType

                    ' Node type rows are sent only while the hierarchy is checked active. Each row
                    ' is written back only if its presentation or text type differs, and rows
                    ' whose name no longer resolves to a node type are skipped.
                    If Not lbxNodeTypes.DataSource Is Nothing Then
                        cDataTable = DirectCast(lbxNodeTypes.DataSource, DataTable)

                        For Each cDataRow In cDataTable.Rows
                            cNodeType = pDimension.NodeTypes.Item(CStr(cDataRow(cColumnName)))

                            If Not cNodeType Is Nothing Then
                                cPresentation = CType(cDataRow(cColumnPresentation), BExDimension.BExDimensionPresentation)
                                cTextType = CType(cDataRow(cColumnTextType), BExDimension.BExDimensionTextType)

                                ' The row stores the presentation as BExAttribute.BExPresentation
                                ' in SetNodeTypes but is read here as the dimension presentation
                                ' enum. CType converts between the two by their underlying value.
                                If cNodeType.Presentation <> cPresentation Or cNodeType.TextType <> cTextType Then
                                    cNodeType.SetPresentation(cPresentation, cTextType)
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Else
            ' With no hierarchy selected in the combo box, only the active state is sent to the
            ' dimension.
            If cbxHierarchyActive.Checked Then
                pDimension.SetHierarchyState(BExDimension.BExHierarchyState.active)
            Else
                pDimension.SetHierarchyState(BExDimension.BExHierarchyState.inactive)
            End If
        End If
    End Sub


    ''' <summary>
    ''' InitTexts must run before InitToolTips, because the form's tooltip copies the window text.
    ''' The first tab is selected so the form always opens on it.
    ''' </summary>
    Private Sub Init()
        Me.InitAccessibility()
        Me.InitHelpInfo()
        Me.InitIcons()
        Me.InitTexts()
        Me.InitToolTips()

        tabCtrlProperties.SelectedTab = tabCtrlProperties.TabPages.Item(0)
    End Sub

    ''' <summary>
    ''' Names given to screen readers for controls that show only an icon or whose label is a
    ''' separate control.
    ''' </summary>
    Private Sub InitAccessibility()
        ' set information for accessibility
        btnMoveDown.AccessibleName = BExAddInTexts.MoveDisplayAttributeOnPositionDown
        btnMoveUp.AccessibleName = BExAddInTexts.MoveDisplayAttributeOnPositionUp
        btnMoveRight.AccessibleName = BExAddInTexts.AddTheSelectedAttributesToTheDisplayedAttributes
        btnMoveLeft.AccessibleName = BExAddInTexts.RemoveTheSelectedAttributesFromTheDisplayedAttributes
        lbxAttributePool.AccessibleName = BExAddInTexts.AvailableAttributes
        lbxDisplayedAttributes.AccessibleName = BExAddInTexts.SelectedAttributes
        lbxNodeTypes.AccessibleName = BExAddInTexts.NodePresentation
        drdnPresentation.AccessibleName = BExAddInTexts.Presentation
        drdnTextType.AccessibleName = BExAddInTexts.TextType
        drdnSortType.AccessibleName = BExAddInTexts.SortAccordingTo
        drdnSortDirection.AccessibleName = BExAddInTexts.SortDirection
        drdnResultAccess.AccessibleName = BExAddInTexts.ResultAccess
        drdnSuppressResultRow.AccessibleName = BExAddInTexts.SuppressResultRows
        cbxCumulation.AccessibleName = BExAddInTexts.CumulateValues
        lbxAttributePool.AccessibleName = BExAddInTexts.AvailableAttributes
        lbxDisplayedAttributes.AccessibleName = BExAddInTexts.SelectedAttributes
        drdnHierarchies.AccessibleName = BExAddInTexts.Hierarchy
    End Sub

    Private Sub InitHelpInfo()
        ' HTML Help
        If CommunicationFactory.Connected Then
            ' Help is wired only while CommunicationFactory reports a connection. Otherwise the
            ' form has no help target.
            hlpChaProperties.HelpNamespace = GetDocuUrl(BExTopic.Properties)
            hlpChaProperties.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Index)
        End If
    End Sub

    ''' <summary>
    ''' Buttons draw their icons from the shared small image list. The indexes refer to positions in
    ''' that list.
    ''' </summary>
    Private Sub InitIcons()
        btnMoveDown.ImageList = BExSharedImageList.SmallImageList
        btnMoveDown.ImageIndex = 18

        btnMoveDownTotal.ImageList = BExSharedImageList.SmallImageList
        btnMoveDownTotal.ImageIndex = 17

        btnMoveUp.ImageList = BExSharedImageList.SmallImageList
        btnMoveUp.ImageIndex = 22

        btnMoveUpTotal.ImageList = BExSharedImageList.SmallImageList
        btnMoveUpTotal.ImageIndex = 21

        btnMoveLeft.ImageList = BExSharedImageList.SmallImageList
        btnMoveLeft.ImageIndex = 19

        btnMoveRight.ImageList = BExSharedImageList.SmallImageList
        btnMoveRight.ImageIndex = 20
    End Sub

    ''' <summary>
    ''' Sets the window title here, and SetTechnicalNames sets it again whenever the technical-name
    ''' mode changes, because DimensionText depends on that mode.
    ''' </summary>
    Private Sub InitTexts()
        'Set Texts
        Me.Text = BExAddInTexts.PropertiesForCharacteristic(DimensionText)

        btnOkay.Text = BExAddInTexts.Ok
        btnCancel.Text = BExAddInTexts.Cancel

        'Set Texts for Tabpages
        tabGeneral.Text = BExAddInTexts.General
        tabAttributes.Text = BExAddInTexts.Attributes
        tabHierarchy.Text = BExAddInTexts.Hierarchy

        'TabGeneral
        lblPresentation.Text = BExAddInTexts.Presentation
        lblTextType.Text = BExAddInTexts.TextType
        lblSortAccordingTo.Text = BExAddInTexts.SortAccordingTo
        lblSortDirection.Text = BExAddInTexts.SortDirection
        lblSuppressResultRows.Text = BExAddInTexts.SuppressResultRows
        lblResultAcess.Text = BExAddInTexts.ResultAccess
        cbxDetailsOnSelection.Text = BExAddInTexts.ProvideDetailsOnSelectionOnly
        cbxCumulation.Text = BExAddInTexts.CumulateValues

        'TabAttributes
        lblAttributePool.Text = BExAddInTexts.AvailableAttributes
        lblDisplayedAttributes.Text = BExAddInTexts.SelectedAttributes
        lblChangeOrder.Text = BExAddInTexts.ChangeOrder

        'TabHierarchy
        lblHierarchyName.Text = BExAddInTexts.Hierarchy
        cbxHierarchyActive.Text = BExAddInTexts.ActivateHierarchy
    End Sub

    Private Sub InitToolTips()
        ' The form-level tooltip repeats the window title, so it is refreshed in SetToolTips after
        ' the title changes.
        ttpChaProp.SetToolTip(Me, Me.Text)
        ttpChaProp.SetToolTip(btnMoveDown, BExAddInTexts.MoveDisplayAttributeOnPositionDown)
        ttpChaProp.SetToolTip(btnMoveDownTotal, BExAddInTexts.MoveDisplayAttributeOnLastPositionDown)
        ttpChaProp.SetToolTip(btnMoveUp, BExAddInTexts.MoveDisplayAttributeOnPositionUp)
        ttpChaProp.SetToolTip(btnMoveUpTotal, BExAddInTexts.MoveDisplayAttributeOnFirstPositionUp)
        ttpChaProp.SetToolTip(btnMoveRight, BExAddInTexts.AddTheSelectedAttributesToTheDisplayedAttributes)
        ttpChaProp.SetToolTip(btnMoveLeft, BExAddInTexts.RemoveTheSelectedAttributesFromTheDisplayedAttributes)
    End Sub

    Private Sub ProcessTechnicalNames()
        ' The flag lives on BExConnect rather than on the form and is read by every Text property
        ' above. After the toggle, all bound label columns are rebuilt.
        BExConnect.DisplayTechnicalNames = Not BExConnect.DisplayTechnicalNames
        SetTechnicalNames()
    End Sub

    ''' <summary>
    ''' These three handlers are attached in code instead of with Handles, so SetTechnicalNames can
    ''' detach them while it rewrites the bound tables. Without that, resetting rows and selections
    ''' would rerun them, and the sort object handler would rebuild the sort type list.
    ''' </summary>
    Private Sub RegisterEvents()
        AddHandler drdnHierarchies.SelectedIndexChanged, AddressOf drdnHierarchies_SelectedIndexChanged
        AddHandler drdnPresentation.SelectedIndexChanged, AddressOf drdnPresentation_SelectedIndexChanged
        AddHandler drdnSortObject.SelectedIndexChanged, AddressOf drdnSortObject_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Must detach exactly the handlers RegisterEvents attached. Otherwise a later RegisterEvents
    ''' would attach a second copy and each event would run twice.
    ''' </summary>
    Private Sub UnRegisterEvents()
        RemoveHandler drdnHierarchies.SelectedIndexChanged, AddressOf drdnHierarchies_SelectedIndexChanged
        RemoveHandler drdnPresentation.SelectedIndexChanged, AddressOf drdnPresentation_SelectedIndexChanged
        RemoveHandler drdnSortObject.SelectedIndexChanged, AddressOf drdnSortObject_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Fills the general tab, then the attribute lists, then the hierarchy controls, and finally
    ''' rewrites labels for the current technical-name mode. SetSortType runs before SetSortObject,
    ''' so the later sort object selection can rebuild the sort type list through its handler.
    ''' </summary>
    Private Sub SetProperties(ByVal iDimension As BExDimension)
        SetPresentation(iDimension.Presentation)
        SetResultAccess(iDimension.ResultSetAcessMode)
        SetSortType(iDimension, iDimension.SortObject)
        Dim cSortDirection As BExDimension.BExSortDirection = BExDimension.BExSortDirection.ascending
        ' If reading SortDirection throws, the combo box falls back to ascending instead of
        ' failing to open.
        Try
            cSortDirection = iDimension.SortDirection
        Catch ex As Exception
            Exit Try
        End Try
        SetSortDirection(cSortDirection)
        SetSortObject(iDimension, iDimension.SortObject)
        SetSuppressResultRow(iDimension.SuppressResults)
        SetTextType(iDimension.TextType)
        cbxDetailsOnSelection.Checked = iDimension.DetailsOnSelection
        ' The details-on-selection checkbox is visible only when the registry value BONUS_FEATURE
        ' reads "X". It is still filled from the dimension either way.
        If BExConnect.RegistryGet("BONUS_FEATURE") = "X" Then cbxDetailsOnSelection.Visible = True Else cbxDetailsOnSelection.Visible = False
        cbxCumulation.Checked = iDimension.Cumulation

        ' SetAttributePool and SetDisplayedAttributes each remove the attribute tab when there are
        ' no attributes. SetHierarchies removes the hierarchy tab when there are no hierarchies.
        SetAttributePool(iDimension)
        SetDisplayedAttributes(iDimension)
        SetHierarchies(iDimension)
        SetNodeTypes(iDimension)
        ' Set after SetHierarchies because SetHierarchies runs the hierarchy handler, which forces
        ' the checkbox on. This assignment restores the dimension's real active state.
        cbxHierarchyActive.Checked = iDimension.HierarchyActive
        ' For the two fixed settings, the user cannot change activation. The hierarchy handler
        ' also leaves the checkbox alone in these cases.
        If iDimension.HierarchyActiveSettings = BExDimension.BExHierarchyActiveSettings.fixedactive OrElse iDimension.HierarchyActiveSettings = BExDimension.BExHierarchyActiveSettings.fixedactivhierarchy Then
            cbxHierarchyActive.Enabled = False
        End If
        SetTechnicalNames()
    End Sub

    ''' <summary>
    ''' Screen readers hear the text of the current sort object and hierarchy, and the
    ''' technical-name button is named after what pressing it will do.
    ''' </summary>
    Private Sub SetAccessibility()
        If drdnSortObject.SelectedIndex >= 0 Then
            drdnSortObject.AccessibleName = drdnSortObject.Items.Item(drdnSortObject.SelectedIndex).ToString
        End If

        If drdnHierarchies.SelectedIndex >= 0 Then
            drdnHierarchies.AccessibleName = drdnHierarchies.Items.Item(drdnHierarchies.SelectedIndex).ToString
        End If

        If BExConnect.DisplayTechnicalNames Then
            btnTechnicalNames.AccessibleName = BExAddInTexts.DoNotDisplayTechnicalNames
        Else
            btnTechnicalNames.AccessibleName = BExAddInTexts.DisplayTechnicalNames
        End If
    End Sub

    ''' <summary>
    ''' The pool holds attributes that are not visible, with their presentation and text type kept
    ''' in hidden columns for ApplyPropertiesTabAttributes. With no attributes, the tab is removed
    ''' and no table is bound.
    ''' </summary>
    Private Sub SetAttributePool(ByVal iDimension As BExDimension)
        If Not iDimension.Attributes.Count > 0 Then
            tabCtrlProperties.TabPages.Remove(tabAttributes)
        Else
            Dim cDataTable As New DataTable

            ' Columns.Add returns the new column, so the caption or data type is set in the same
            ' statement.
            cDataTable.Columns.Add(cColumnText).Caption = BExAddInTexts.Text
            cDataTable.Columns.Add(cColumnName).Caption = ""
            cDataTable.Columns.Add(cColumnPresentation).DataType = GetType(BExAttribute.BExPresentation)
            cDataTable.Columns.Add(cColumnTextType).DataType = GetType(BExDimension.BExDimensionTextType)

            ' ValueMember and DisplayMember are set before DataSource, so the list box binds to
            ' the right columns from the start.
            lbxAttributePool.ValueMember = cColumnName
            lbxAttributePool.DisplayMember = cColumnText
            lbxAttributePool.DataSource = cDataTable

            ' The list box shows the table's DefaultView, so this sort orders the pool
            ' alphabetically by label, including rows added later.
            cDataTable.DefaultView.Sort = cColumnText

            Dim cAttribute As BExAttribute
            For Each cAttribute In iDimension.Attributes
                ' Only hidden attributes go into the pool. Visible ones go into the displayed list
                ' in SetDisplayedAttributes.
                If cAttribute.Visible = False Then
                    cDataTable.Rows.Add(New Object() {AttributeText(cAttribute), cAttribute.AttributeName, cAttribute.Presentation, cAttribute.TextType})
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the displayed list in position order. The view blocks editing, adding and deleting
    ''' through the binding, so the list's order is the row order, and ApplyPropertiesTabAttributes
    ''' turns that order into positions.
    ''' </summary>
    Private Sub SetDisplayedAttributes(ByVal iDimension As BExDimension)
        If Not iDimension.Attributes.Count > 0 Then
            tabCtrlProperties.TabPages.Remove(tabAttributes)
        Else
            Dim cDataTable As New DataTable
            cDataTable.Columns.Add(cColumnText).Caption = BExAddInTexts.Text
            cDataTable.Columns.Add(cColumnName).Caption = ""
            cDataTable.Columns.Add(cColumnPresentation).DataType = GetType(BExAttribute.BExPresentation)
            cDataTable.Columns.Add(cColumnTextType).DataType = GetType(BExDimension.BExDimensionTextType)

            cDataTable.DefaultView.AllowDelete = False
            cDataTable.DefaultView.AllowEdit = False
            cDataTable.DefaultView.AllowNew = False

            lbxDisplayedAttributes.ValueMember = cColumnName
            lbxDisplayedAttributes.DisplayMember = cColumnText
            lbxDisplayedAttributes.DataSource = cDataTable

            '' Food for Sort values
            Dim cSortData As New ArrayList
            ' cSortData holds the positions and cTags holds the attributes at the same indexes.
            ' SortAccordingToPosition reorders both in step, so each attribute stays paired with
            ' its position.
            Dim cTags As New ArrayList

            Dim cAttribute As BExAttribute
            ' For example, attributes A, B and C at positions 3, 1 and 2 are collected as [3,1,2]
            ' and [A,B,C], and they end up as [1,2,3] and [B,C,A].
            For Each cAttribute In iDimension.Attributes
                If cAttribute.Visible = True Then
                    cSortData.Add(cAttribute.Position)
                    cTags.Add(cAttribute)
                End If
            Next

            'Siehe Sort-Icon
            If cSortData.Count > 1 Then SortAccordingToPosition(cSortData, cTags)

            ' Rows are added in the sorted tag order. The Visible check repeats the filter used
            ' when the tags were collected.
            For Each cAttribute In cTags
                If cAttribute.Visible = True Then
                    cDataTable.Rows.Add(New Object() {AttributeText(cAttribute), cAttribute.AttributeName, cAttribute.Presentation, cAttribute.TextType})
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' On the first call, this creates and binds the Key/Text table. On later calls, it clears and
    ''' refills the same table, so the binding is kept.
    ''' </summary>
    Private Sub SetHierarchies(ByVal iDimension As BExDimension)
        If iDimension.Hierarchies.Count = 0 Then
            tabCtrlProperties.TabPages.Remove(tabHierarchy)
        Else
            Dim cDataTable As DataTable = Nothing
            If drdnHierarchies.DataSource Is Nothing Then
                cDataTable = New DataTable

                cDataTable.Columns.Add(cColumnKey).DataType = GetType(String)
                cDataTable.Columns.Add(cColumnText).DataType = GetType(String)

                drdnHierarchies.ValueMember = cColumnKey
                drdnHierarchies.DisplayMember = cColumnText
                drdnHierarchies.DataSource = cDataTable
            Else
                cDataTable = CType(drdnHierarchies.DataSource, DataTable)
                cDataTable.Rows.Clear()
            End If

            Dim cHierarchy As BExHierarchy
            Dim cDataRow As DataRow
            For Each cHierarchy In iDimension.Hierarchies
                cDataRow = cDataTable.NewRow
                cDataRow(cColumnKey) = cHierarchy.Key
                cDataRow(cColumnText) = Me.HierarchyText(cHierarchy)
                cDataTable.Rows.Add(cDataRow)
            Next

            ' The current hierarchy is selected by key. When there is none, the combo box keeps
            ' whatever selection the binding gave it.
            If Not iDimension.CurrentHierarchy Is Nothing Then
                drdnHierarchies.SelectedValue = iDimension.CurrentHierarchy.Key
            End If
            ' Calls the handler directly so the checkbox, node list state, tooltips and accessible
            ' names are computed even if setting SelectedValue raised no change event.
            drdnHierarchies_SelectedIndexChanged(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Node types matter only with hierarchies, so nothing is bound when the dimension has none.
    ''' Like SetHierarchies, it reuses an existing bound table by clearing its rows.
    ''' </summary>
    Private Sub SetNodeTypes(ByVal iDimension As BExDimension)
        If pDimension.Hierarchies.Count = 0 Then
            Exit Sub
        End If

        Dim cDataTable As DataTable = Nothing
        If lbxNodeTypes.DataSource Is Nothing Then
            cDataTable = New DataTable

            cDataTable.Columns.Add(cColumnName).DataType = GetType(String)
            cDataTable.Columns.Add(cColumnText).DataType = GetType(String)
            cDataTable.Columns.Add(cColumnPresentation).DataType = GetType(BExAttribute.BExPresentation)
            cDataTable.Columns.Add(cColumnTextType).DataType = GetType(BExDimension.BExDimensionTextType)

            cDataTable.DefaultView.AllowDelete = False
            cDataTable.DefaultView.AllowEdit = False
            cDataTable.DefaultView.AllowNew = False

            lbxNodeTypes.ValueMember = cColumnName
            lbxNodeTypes.DisplayMember = cColumnText
            lbxNodeTypes.DataSource = cDataTable
        Else
            cDataTable = DirectCast(lbxNodeTypes.DataSource, DataTable)
            cDataTable.Rows.Clear()
        End If

        Dim cNodeType As BExNodeType
        ' The row keeps the node type's presentation and text type. ApplyPropertiesTabHierarchy
        ' compares them with the node type and the node type properties window receives the row.
        For Each cNodeType In iDimension.NodeTypes
            cDataTable.Rows.Add(New Object() {cNodeType.Name, Me.NodeTypeText(cNodeType), cNodeType.Presentation, cNodeType.TextType})
        Next
    End Sub

    ''' <summary>
    ''' Offers only the presentations the dimension reports as possible. Each row's text comes from
    ''' BExDimension.PresentationText.
    ''' </summary>
    Private Sub SetPresentation(ByVal iPresentation As BExDimension.BExDimensionPresentation)
        ' Erstelle Tabelle für die DropDownBox
        Dim cDataTable As New DataTable
        cDataTable.Columns.Add(cColumnKey).DataType = GetType(BExDimension.BExDimensionPresentation)
        cDataTable.Columns.Add(cColumnText).DataType = GetType(String)

        drdnPresentation.ValueMember = cColumnKey
        drdnPresentation.DisplayMember = cColumnText
        drdnPresentation.DataSource = cDataTable

        Dim cPresentation As BExDimension.BExDimensionPresentation
        Dim cDataRow As DataRow
        ' Rows are added after binding, so the combo box shows them as they arrive.
        For Each cPresentation In pDimension.PossiblePresentations
            cDataRow = cDataTable.NewRow
            cDataRow(cColumnKey) = cPresentation
            cDataRow(cColumnText) = BExDimension.PresentationText(cPresentation)
            cDataTable.Rows.Add(cDataRow)
        Next

        '' Select actually set properties
        '' Workaround by setting a value set, closed to empty string to -1
        drdnPresentation.SelectedValue = -1
        ' An enum column keeps its values as Integer under Mono, so each value is looked up as one.
        drdnPresentation.SelectedValue = CInt(iPresentation)
    End Sub

    ''' <summary>
    ''' Lists the four result access modes in a fixed order. The selection is taken from
    ''' pDimension's current mode.
    ''' </summary>
    Private Sub SetResultAccess(ByVal iResultAccess As BExDimension.BExResultSetAcessMode)
        Dim cDataTable As New DataTable
        cDataTable.Columns.Add(cColumnKey).DataType = GetType(BExDimension.BExResultSetAcessMode)
        cDataTable.Columns.Add(cColumnText).DataType = GetType(String)

        drdnResultAccess.ValueMember = cColumnKey
        drdnResultAccess.DisplayMember = cColumnText
        drdnResultAccess.DataSource = cDataTable

        ' One DataRow variable is reused for each NewRow/Add pair. Each NewRow creates a new row,
        ' so no row is added twice.
        Dim cDataRow As DataRow = Nothing
        cDataRow = cDataTable.NewRow
        cDataRow(cColumnKey) = BExDimension.BExResultSetAcessMode.overwrite
        cDataRow(cColumnText) = BExAddInTexts.ResultAccessMode(BExDimension.BExResultSetAcessMode.overwrite)
        cDataTable.Rows.Add(cDataRow)
        cDataRow = cDataTable.NewRow
        cDataRow(cColumnKey) = BExDimension.BExResultSetAcessMode.read
        cDataRow(cColumnText) = BExAddInTexts.ResultAccessMode(BExDimension.BExResultSetAcessMode.read)
        cDataTable.Rows.Add(cDataRow)
        cDataRow = cDataTable.NewRow
        cDataRow(cColumnKey) = BExDimension.BExResultSetAcessMode.add
        cDataRow(cColumnText) = BExAddInTexts.ResultAccessMode(BExDimension.BExResultSetAcessMode.add)
        cDataTable.Rows.Add(cDataRow)
        cDataRow = cDataTable.NewRow
        cDataRow(cColumnKey) = BExDimension.BExResultSetAcessMode.addRows
        cDataRow(cColumnText) = BExAddInTexts.ResultAccessMode(BExDimension.BExResultSetAcessMode.addRows)
        cDataTable.Rows.Add(cDataRow)

        ' The Integer form of the enum is used for the lookup, as in SetPresentation.
        drdnResultAccess.SelectedValue = CInt(pDimension.ResultSetAcessMode)
    End Sub

    ''' <summary>
    ''' Two fixed entries, ascending then descending. The value passed in is selected, and that
    ''' value is ascending when SetProperties could not read the direction.
    ''' </summary>
    Private Sub SetSortDirection(ByVal iSortDirection As BExDimension.BExSortDirection)
        Dim cDataTable As New DataTable
        cDataTable.Columns.Add(cColumnKey).DataType = GetType(BExDimension.BExSortDirection)
        cDataTable.Columns.Add(cColumnText).DataType = GetType(String)

        drdnSortDirection.ValueMember = cColumnKey
        drdnSortDirection.DisplayMember = cColumnText
        drdnSortDirection.DataSource = cDataTable

        Dim cDataRow As DataRow = Nothing
        cDataRow = cDataTable.NewRow
        cDataRow(cColumnKey) = BExDimension.BExSortDirection.ascending
        cDataRow(cColumnText) = BExAddInTexts.Ascending
        cDataTable.Rows.Add(cDataRow)
        cDataRow = cDataTable.NewRow
        cDataRow(cColumnKey) = BExDimension.BExSortDirection.descending
        cDataRow(cColumnText) = BExAddInTexts.Descending
        cDataTable.Rows.Add(cDataRow)

        drdnSortDirection.SelectedValue = CInt(iSortDirection)
    End Sub

    ''' <summary>
    ''' The isAttribute column lets SetTechnicalNames choose the attribute or the dimension label
    ''' when it rebuilds the texts. Every attribute is offered, whether it is visible or not.
    ''' </summary>
    Private Sub SetSortObject(ByVal iDimension As BExDimension, ByVal iSortObject As String)
        Dim cDataTable As New DataTable
        cDataTable.Columns.Add(cColumnKey).DataType = GetType(String)
        cDataTable.Columns.Add(cColumnText).DataType = GetType(String)
        cDataTable.Columns.Add("isAttribute").DataType = GetType(Boolean)

        drdnSortObject.ValueMember = cColumnKey
        drdnSortObject.DisplayMember = cColumnText
        drdnSortObject.DataSource = cDataTable

        ' The first entry is the characteristic itself, keyed by its InfoObject.
        ' ApplyPropertiesTabGeneral sends that key as an empty sort object, and an empty one selects it.
        Dim cDataRow As DataRow = cDataTable.NewRow
        cDataRow(cColumnKey) = iDimension.InfoObject
        cDataRow(cColumnText) = DimensionText(iDimension)
        cDataRow("isAttribute") = False
        cDataTable.Rows.Add(cDataRow)

        Dim cAttribute As BExAttribute
        For Each cAttribute In iDimension.Attributes
            cDataRow = cDataTable.NewRow
            cDataRow(cColumnKey) = cAttribute.AttributeName
            cDataRow(cColumnText) = AttributeText(cAttribute)
            cDataRow("isAttribute") = True
            cDataTable.Rows.Add(cDataRow)
        Next

        ' An empty sort object selects the characteristic's own row.
        drdnSortObject.SelectedValue = If(iSortObject = "", iDimension.InfoObject, iSortObject)
    End Sub

    ''' <summary>
    ''' Builds the sort type list for the given sort object, because the possible sort types depend
    ''' on it. drdnSortObject_SelectedIndexChanged calls this again with "" for the characteristic
    ''' or with the attribute name.
    ''' </summary>
    Private Sub SetSortType(ByVal iDimension As BExDimension, ByVal iSortObject As String)
        Dim cDataTable As New DataTable
        cDataTable.Columns.Add(cColumnKey).DataType = GetType(BExDimension.BExSortType)
        cDataTable.Columns.Add(cColumnText).DataType = GetType(String)

        drdnSortType.ValueMember = cColumnKey
        drdnSortType.DisplayMember = cColumnText
        drdnSortType.DataSource = cDataTable

        Dim cSortType As BExDimension.BExSortType
        For Each cSortType In iDimension.PossibleSortTypes(iSortObject)
            ' hierarchic is offered only when the dimension is already sorted hierarchically.
            ' Otherwise it is left out even if PossibleSortTypes includes it.
            If cSortType <> BExDimension.BExSortType.hierarchic Or iDimension.SortType = BExDimension.BExSortType.hierarchic Then
                Dim cDataRow As DataRow = cDataTable.NewRow
                cDataRow(cColumnKey) = cSortType
                cDataRow(cColumnText) = BExDimension.DimensionSortType(cSortType)
                cDataTable.Rows.Add(cDataRow)
            End If
        Next

        ' The selection is always the dimension's stored sort type. If that type is missing from
        ' the new list, the combo box has no matching value to select.
        drdnSortType.SelectedValue = CInt(iDimension.SortType)
    End Sub

    ''' <summary>
    ''' Offers three fixed suppression choices, never, always and conditional, and selects the one
    ''' passed in.
    ''' </summary>
    Private Sub SetSuppressResultRow(ByVal iSuppressResultRow As BExDimension.BExSuppressResult)
        Dim cDataTable As New DataTable
        cDataTable.Columns.Add(cColumnKey).DataType = GetType(BExDimension.BExSuppressResult)
        cDataTable.Columns.Add(cColumnText).DataType = GetType(String)

        drdnSuppressResultRow.ValueMember = cColumnKey
        drdnSuppressResultRow.DisplayMember = cColumnText
        drdnSuppressResultRow.DataSource = cDataTable

        Dim cDataRow As DataRow = Nothing
        cDataRow = cDataTable.NewRow
        cDataRow(cColumnKey) = BExDimension.BExSuppressResult.never
        cDataRow(cColumnText) = BExAddInTexts.Never
        cDataTable.Rows.Add(cDataRow)
        cDataRow = cDataTable.NewRow
        cDataRow(cColumnKey) = BExDimension.BExSuppressResult.always
        cDataRow(cColumnText) = BExAddInTexts.Always
        cDataTable.Rows.Add(cDataRow)
        cDataRow = cDataTable.NewRow
        cDataRow(cColumnKey) = BExDimension.BExSuppressResult.conditional
        cDataRow(cColumnText) = BExAddInTexts.Conditional
        cDataTable.Rows.Add(cDataRow)

        drdnSuppressResultRow.SelectedValue = CInt(iSuppressResultRow)
    End Sub

    ''' <summary>
    ''' Rewrites the Text column of every bound table for the current technical-name mode, using the
    ''' keys or names stored in each row. The handlers are detached for the whole rewrite and
    ''' reattached at the end.
    ''' </summary>
    Private Sub SetTechnicalNames()
        Dim cDataTable As DataTable = Nothing

        UnRegisterEvents()

        ' The title is rebuilt first because SetToolTips, called near the end, copies it into the
        ' form tooltip.
        Me.Text = BExAddInTexts.PropertiesForCharacteristic(DimensionText)

        If Not drdnSortObject.DataSource Is Nothing Then
            ' The selected index is saved before the rewrite and restored after AcceptChanges, so
            ' the sort object choice survives.
            cDataTable = DirectCast(drdnSortObject.DataSource, DataTable)
            ' AcceptChanges resets the bound list under Mono, so the selection is kept and set again.
            Dim cSortObjectIndex As Integer = drdnSortObject.SelectedIndex

            ' Attribute rows look their label up by key. The single non-attribute row is always
            ' the characteristic itself.
            For Each cDataRow As DataRow In cDataTable.Rows
                If CBool(cDataRow("isAttribute")) = True Then
                    cDataRow(cColumnText) = AttributeText(cDataRow(cColumnKey).ToString)
                Else
                    cDataRow(cColumnText) = DimensionText
                End If
            Next
            ' AcceptChanges commits the edited rows, so the bound controls redraw with the new
            ' texts.
            cDataTable.AcceptChanges()
            ' Set while handlers are detached, so restoring the selection does not rebuild the
            ' sort type list.
            drdnSortObject.SelectedIndex = cSortObjectIndex
        End If

        If Not lbxDisplayedAttributes.DataSource Is Nothing Then
            cDataTable = DirectCast(lbxDisplayedAttributes.DataSource, DataTable)

            For Each cDataRow As DataRow In cDataTable.Rows
                cDataRow(cColumnText) = AttributeText(CStr(cDataRow(cColumnName)))
            Next
            cDataTable.AcceptChanges()
        End If

        If Not lbxAttributePool.DataSource Is Nothing Then
            cDataTable = DirectCast(lbxAttributePool.DataSource, DataTable)

            For Each cDataRow As DataRow In cDataTable.Rows
                cDataRow(cColumnText) = AttributeText(CStr(cDataRow(cColumnName)))
            Next
            cDataTable.AcceptChanges()
        End If

        If Not drdnHierarchies.DataSource Is Nothing Then
            cDataTable = DirectCast(drdnHierarchies.DataSource, DataTable)

            For Each cDataRow As DataRow In cDataTable.Rows
                cDataRow(cColumnText) = HierarchyText(CStr(cDataRow(cColumnKey)))
            Next
            cDataTable.AcceptChanges()
        End If

        If Not lbxNodeTypes.DataSource Is Nothing Then
            cDataTable = DirectCast(lbxNodeTypes.DataSource, DataTable)

            For Each cDataRow As DataRow In cDataTable.Rows
                cDataRow(cColumnText) = NodeTypeText(CStr(cDataRow(cColumnName)))
            Next
            cDataTable.AcceptChanges()
        End If

        ' Tooltips and accessible names include the rewritten texts, so they are refreshed only
        ' after all tables are updated.
        SetToolTips()
        SetAccessibility()
        ' Handlers are reattached last, after every row has been rewritten and the selections
        ' restored.
        RegisterEvents()
    End Sub

    ''' <summary>
    ''' Offers the text types the dimension reports as possible and selects the given one by its
    ''' Integer value.
    ''' </summary>
    Private Sub SetTextType(ByVal iTextType As BExDimension.BExDimensionTextType)
        Dim cDataTable As New DataTable
        cDataTable.Columns.Add(cColumnKey).DataType = GetType(BExDimension.BExDimensionTextType)
        cDataTable.Columns.Add(cColumnText).DataType = GetType(String)

        drdnTextType.ValueMember = cColumnKey
        drdnTextType.DisplayMember = cColumnText
        drdnTextType.DataSource = cDataTable

        Dim cTextType As BExDimension.BExDimensionTextType
        Dim cDataRow As DataRow
        For Each cTextType In pDimension.PossibleTextTypes
            cDataRow = cDataTable.NewRow
            cDataRow(cColumnKey) = cTextType
            cDataRow(cColumnText) = BExDimension.PresentationTextType(cTextType)
            cDataTable.Rows.Add(cDataRow)
        Next

        drdnTextType.SelectedValue = CInt(iTextType)
    End Sub

    ''' <summary>
    ''' Runs the two hover handlers directly with placeholder arguments, so their tooltips reflect
    ''' the current hierarchy and technical-name mode without waiting for a hover.
    ''' </summary>
    Private Sub SetToolTips()
        ttpChaProp.SetToolTip(Me, Me.Text)
        lbxNodeTypes_MouseHover(Me, Nothing)
        btnTechnicalName_MouseHover(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Bubble sort of integer positions in cSortArr. cTags is swapped in step only when it has the
    ''' same count, which keeps each tag at the same index as its position. With the default start
    ''' of 0, the general branch is the one taken for the lists of two or more entries that
    ''' SetDisplayedAttributes passes.
    ''' </summary>
    Private Sub SortAccordingToPosition(ByRef cSortArr As ArrayList, Optional ByRef cTags As ArrayList = Nothing, Optional ByVal iZeroInclude As Boolean = True)
        Dim cStartcount As Integer
        ' User can set with iZeroInclude true/faulse, if zero is valide
        If Not iZeroInclude Then
            'Valid positions begin from 1
            cStartcount = 1
        End If
        ' For example, two entries give 2 - 0 + 1 = 3, so the general branch below handles them.
        Dim cStopcount As Integer = cSortArr.Count
        Dim cAttributes As Boolean

        ' A tags list of a different length is ignored, and only the positions are sorted.
        If Not IsNothing(cTags) Then
            If cTags.Count = cSortArr.Count Then
                cAttributes = True
            End If
        End If

        If cStopcount > cStartcount Then
            '-------------only two values------------
            If cStopcount - cStartcount + 1 = 2 Then
                If CInt(cSortArr.Item(cStartcount)) > CInt(cSortArr.Item(cStopcount)) Then
                    SwitchValues(cSortArr, cStartcount, cStopcount)
                    If cAttributes = True Then SwitchAttributes(cTags, cStartcount, cStopcount)
                End If
            Else
                '-------------more than two values-------
                Dim cSorted As Boolean
                Dim cIdxA As Integer
                Dim cIdxB As Integer

                ' Each pass moves the largest remaining value to the end, so the inner loop skips
                ' the last cIdxA entries. For [3,1,2], the first pass swaps to [1,3,2] and then
                ' [1,2,3].
                For cIdxA = 0 To cSortArr.Count - 1
                    cSorted = True
                    'we not include the border array item
                    For cIdxB = 0 To cSortArr.Count - 2 - cIdxA
                        If CInt(cSortArr.Item(cIdxB)) > CInt(cSortArr.Item(cIdxB + 1)) Then
                            SwitchValues(cSortArr, cIdxB, cIdxB + 1)
                            If cAttributes = True Then SwitchAttributes(cTags, cIdxB, cIdxB + 1)
                            cSorted = False
                        End If
                    Next
                    ' A pass with no swaps means the list is ordered, so the sort stops early.
                    If cSorted = True Then Exit Sub
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Swaps two neighbouring entries. It removes the entry at iValue1 twice, which takes out
    ''' iValue1 and the entry after it, then inserts them back in reverse. This relies on iValue2
    ''' being iValue1 + 1, as the bubble sort passes.
    ''' </summary>
    Private Sub SwitchValues(ByRef cSortArr As ArrayList, ByVal iValue1 As Integer, ByVal iValue2 As Integer)
        Dim cVal1 As Integer = CInt(cSortArr.Item(iValue1))
        Dim cVal2 As Integer = CInt(cSortArr.Item(iValue2))

        ' For example, [5,3] with indexes 0 and 1 becomes [], then [3] after the first insert,
        ' then [3,5] after the second.
        cSortArr.RemoveAt(iValue1)
        cSortArr.RemoveAt(iValue1)

        cSortArr.Insert(iValue1, cVal2)
        cSortArr.Insert(iValue2, cVal1)
    End Sub

    ''' <summary>
    ''' Same neighbour swap as SwitchValues, applied to the attribute list so it stays aligned with
    ''' the positions.
    ''' </summary>
    Private Sub SwitchAttributes(ByRef cTags As ArrayList, ByVal iValue1 As Integer, ByVal iValue2 As Integer)
        Dim cVal1 As BExAttribute = CType(cTags.Item(iValue1), BExAttribute)
        Dim cVal2 As BExAttribute = CType(cTags.Item(iValue2), BExAttribute)

        cTags.RemoveAt(iValue1)
        cTags.RemoveAt(iValue1)

        cTags.Insert(iValue1, cVal2)
        cTags.Insert(iValue2, cVal1)
    End Sub

#End Region

#Region "Event Handlers"
    Private Sub BExHWindCharacteristicProperties_Load(ByVal iSender As Object, ByVal iEventArgs As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Every move button first clears pDragStart, so a click does not leave a pending drag for the
    ''' next mouse move.
    ''' </summary>
    Private Sub btnMoveUpTotal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveUpTotal.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryToTop(Me.lbxDisplayedAttributes)
    End Sub

    Private Sub btnMoveDownTotal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveDownTotal.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryToBottom(Me.lbxDisplayedAttributes)
    End Sub

    ''' <summary>
    ''' Moving left sends the selected displayed attributes to the bottom of the pool. Moving right
    ''' sends pool entries to the bottom of the displayed list.
    ''' </summary>
    Private Sub btnMoveLeft_Click(ByVal iSender As Object, ByVal iEventArgs As System.EventArgs) Handles btnMoveLeft.Click
        lbx_DragDropCancel()
        HelperListBox.MoveItemSourceToTarget(Me.lbxDisplayedAttributes, Me.lbxAttributePool, HelperListBox.ListBoxPosition.bottom)
    End Sub

    Private Sub btnMoveRight_Click(ByVal iSender As Object, ByVal iEventArgs As System.EventArgs) Handles btnMoveRight.Click
        lbx_DragDropCancel()
        HelperListBox.MoveItemSourceToTarget(Me.lbxAttributePool, Me.lbxDisplayedAttributes, HelperListBox.ListBoxPosition.bottom)
    End Sub

    Private Sub btnMoveDown_Click(ByVal iSender As Object, ByVal iEventArgs As System.EventArgs) Handles btnMoveDown.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryDown(Me.lbxDisplayedAttributes)
    End Sub

    Private Sub btnMoveUp_Click(ByVal iSender As Object, ByVal iEventArgs As System.EventArgs) Handles btnMoveUp.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryUp(Me.lbxDisplayedAttributes)
    End Sub

    ''' <summary>
    ''' In the synchronous case, the cursor is restored right after applying. Otherwise
    ''' ApplyProperties is handed to BExThreads.Process with the application, and this handler does
    ''' not restore the cursor.
    ''' </summary>
    Private Sub btnOk_Click(ByVal iSender As Object, ByVal iEventArgs As System.EventArgs) Handles btnOkay.Click
        Me.Cursor = Cursors.WaitCursor
        If pNoNewThread Then
            ApplyProperties()
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        BExThreads.Process(AddressOf ApplyProperties, pDimension.Request.DataProvider.Application)
    End Sub

    ''' <summary>
    ''' Toggles the shared technical-name mode and relabels every list on this form.
    ''' </summary>
    Private Sub btnTechnicalNames_Click(ByVal iSender As Object, ByVal iEventArgs As System.EventArgs) Handles btnTechnicalNames.Click
        ProcessTechnicalNames()
    End Sub

    ''' <summary>
    ''' The tooltip describes the action the button will take, which is the opposite of the current
    ''' mode.
    ''' </summary>
    Private Sub btnTechnicalName_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnTechnicalNames.MouseHover
        If BExConnect.DisplayTechnicalNames Then
            ttpChaProp.SetToolTip(btnTechnicalNames, BExAddInTexts.DoNotDisplayTechnicalNames)
        Else
            ttpChaProp.SetToolTip(btnTechnicalNames, BExAddInTexts.DisplayTechnicalNames)
        End If
    End Sub

    ''' <summary>
    ''' With a selection, the checkbox is turned on. Unless activation is fixed, a missing value or
    ''' the "!!" key disables and clears it. With no selection, the checkbox is cleared and
    ''' disabled.
    ''' </summary>
    Private Sub drdnHierarchies_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If drdnHierarchies.SelectedIndex <> -1 Then
            cbxHierarchyActive.Checked = True
            If pDimension.HierarchyActiveSettings <> BExDimension.BExHierarchyActiveSettings.fixedactivhierarchy AndAlso pDimension.HierarchyActiveSettings <> BExDimension.BExHierarchyActiveSettings.fixedactive Then
                If drdnHierarchies.SelectedValue Is Nothing OrElse drdnHierarchies.SelectedValue.ToString = "!!" Then
                    cbxHierarchyActive.Enabled = False
                    cbxHierarchyActive.Checked = False
                Else
                    cbxHierarchyActive.Checked = True
                    cbxHierarchyActive.Enabled = True
                End If
            End If
        Else
            cbxHierarchyActive.Checked = False
            cbxHierarchyActive.Enabled = False
        End If

        ' "!!" stands in for "no current hierarchy", so the node type list is enabled only when
        ' the selected hierarchy is the dimension's current one.
        Dim cCurrentHierarchyKey As String = Nothing
        If pDimension.CurrentHierarchy Is Nothing Then
            cCurrentHierarchyKey = "!!"
        Else
            cCurrentHierarchyKey = pDimension.CurrentHierarchy.Key
        End If
        If cCurrentHierarchyKey = CStr(drdnHierarchies.SelectedValue) Then
            lbxNodeTypes.Enabled = True
        Else
            lbxNodeTypes.Enabled = False
        End If

        SetToolTips()
        SetAccessibility()
    End Sub

    ''' <summary>
    ''' Disables the text type choice for the presentations that PresentationTextType maps without
    ''' regard to text type.
    ''' </summary>
    Private Sub drdnPresentation_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim cPresentation As BExDimension.BExDimensionPresentation
        ' If the selected value cannot be converted, cPresentation keeps its default enum value
        ' and the Select below runs on that value.
        Try
            cPresentation = CType(drdnPresentation.SelectedValue, BExDimension.BExDimensionPresentation)
        Catch ex As InvalidCastException
            Exit Try
        End Try
        Select Case cPresentation
            Case BExDimension.BExDimensionPresentation.technicalname
                drdnTextType.Enabled = False
            Case BExDimension.BExDimensionPresentation.textToKey
                drdnTextType.Enabled = False
            Case Else
                drdnTextType.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the sort types for the newly chosen sort object. The characteristic's own entry is
    ''' passed as an empty string.
    ''' </summary>
    Private Sub drdnSortObject_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim cAttribute As String = ""
        If Not drdnSortObject.SelectedValue Is Nothing AndAlso drdnSortObject.SelectedValue.ToString <> pDimension.InfoObject Then cAttribute = drdnSortObject.SelectedValue.ToString
        SetSortType(pDimension, cAttribute)

        SetToolTips()
        SetAccessibility()
    End Sub

    ''' <summary>
    ''' The menu is rebuilt on every popup for the list box it was opened on. It offers properties,
    ''' plus "display" for the pool or "do not display" for the displayed list, and it shows nothing
    ''' if no item is selected.
    ''' </summary>
    Private Sub ctmCha_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctmCha.Popup
        If Not TypeOf sender Is ContextMenu Then Exit Sub

        ctmCha.MenuItems.Clear()

        Dim cListBox As ListBox = CType(ctmCha.SourceControl, ListBox)
        Dim cIndex As Integer = cListBox.SelectedIndex
        If cIndex = -1 Then Exit Sub
        ' The index is assigned back to the list box so the selection is current before the bound
        ' row is read.
        cListBox.SelectedIndex = cIndex
        Dim cDataRow As DataRow = CType(cListBox.Items(cIndex), DataRowView).Row
        Dim cAttribute As BExAttribute = pDimension.Attributes.Item(cDataRow(cColumnName).ToString)

        Dim cMenuItem As MenuItem = New AttributeMenuItem(cAttribute, AttributeMenuItem.BExCommand.DisplayAttributeProperties, BExAddInTexts.Properties)
        ctmCha.MenuItems.Add(cMenuItem)
        AddHandler cMenuItem.Click, New EventHandler(AddressOf Me.ctmChaMenuItem_Click)

        If lbxAttributePool Is cListBox Then
            cMenuItem = New AttributeMenuItem(cAttribute, AttributeMenuItem.BExCommand.DisplayAttribute, BExAddInTexts.Display)
        Else
            cMenuItem = New AttributeMenuItem(cAttribute, AttributeMenuItem.BExCommand.HideAttribute, BExAddInTexts.DoNotDisplay)
        End If
        ctmCha.MenuItems.Add(cMenuItem)
        AddHandler cMenuItem.Click, New EventHandler(AddressOf Me.ctmChaMenuItem_Click)
    End Sub

    ''' <summary>
    ''' Properties opens the window for whichever list has the attribute selected. Display and hide
    ''' reuse the move button handlers, so they act on that list's current selection.
    ''' </summary>
    Private Sub ctmChaMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not TypeOf sender Is AttributeMenuItem Then Exit Sub

        Dim cMenuItem As AttributeMenuItem = CType(sender, AttributeMenuItem)
        Me.Cursor = Cursors.WaitCursor
        Try
            ' If command is called by keyboard the selected item is only selected 
            ' in tht listbox which lbxAttributePool/lbxDisplayedAttributes
            Try
                Select Case cMenuItem.pCommand
                    Case AttributeMenuItem.BExCommand.DisplayAttributeProperties
                        If CStr(lbxDisplayedAttributes.SelectedValue) = cMenuItem.pAttribute.AttributeName Then
                            ctmChaMenuItem_DoubleClick(Me.lbxDisplayedAttributes, Nothing)
                        ElseIf CStr(lbxAttributePool.SelectedValue) = cMenuItem.pAttribute.AttributeName Then
                            ctmChaMenuItem_DoubleClick(Me.lbxAttributePool, Nothing)
                        End If
                    Case AttributeMenuItem.BExCommand.DisplayAttribute
                        btnMoveRight_Click(Nothing, Nothing)
                    Case AttributeMenuItem.BExCommand.HideAttribute
                        btnMoveLeft_Click(Nothing, Nothing)
                End Select
            Catch ex As Exception
                ' Any failure is rethrown as "CriticalProgramError" with the original as inner
                ' exception. The Finally block still restores the cursor first.
                Throw New Exception("CriticalProgramError", ex)
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Opens the attribute properties window for the selected item, passing both the attribute and
    ''' its bound row, and disposes the window once ShowDialog returns.
    ''' </summary>
    Private Sub ctmChaMenuItem_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not TypeOf sender Is ListBox Then Exit Sub
        Dim cListBox As ListBox = CType(sender, ListBox)
        If cListBox.SelectedItem Is Nothing Then Exit Sub

        Me.Cursor = Cursors.WaitCursor

        Dim cAttribute As BExAttribute = pDimension.Attributes.Item(CStr(cListBox.SelectedValue))

        Dim cProperties As Form = New BExHWindAttrProperties(cAttribute, CType(cListBox.SelectedItem, DataRowView).Row)
        cProperties.ShowDialog()
        cProperties.Dispose()

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Same rebuild-on-popup pattern as the attribute menu, with a single properties entry for the
    ''' selected node type.
    ''' </summary>
    Private Sub ctmNode_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctmNode.Popup
        If Not TypeOf sender Is ContextMenu Then Exit Sub

        ctmNode.MenuItems.Clear()

        Dim cListBox As ListBox = CType(ctmNode.SourceControl, ListBox)
        Dim cIndex As Integer = cListBox.SelectedIndex
        If cIndex = -1 Then Exit Sub
        cListBox.SelectedIndex = cIndex
        Dim cDataRow As DataRow = CType(cListBox.Items(cIndex), DataRowView).Row
        Dim cNodetype As BExNodeType = pDimension.NodeTypes.Item(cDataRow(cColumnName).ToString)

        Dim cMenuItem As MenuItem = New NodeTypeMenuItem(cNodetype, NodeTypeMenuItem.BExCommand.DisplayNodetypeProperties, BExAddInTexts.Properties)
        ctmNode.MenuItems.Add(cMenuItem)
        AddHandler cMenuItem.Click, New EventHandler(AddressOf Me.ctmNode_MenuItemClick)
    End Sub

    ''' <summary>
    ''' Unlike the attribute menu, errors here are written to Trace and not rethrown.
    ''' </summary>
    Private Sub ctmNode_MenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not TypeOf sender Is NodeTypeMenuItem Then Exit Sub

        Dim cMenuItem As NodeTypeMenuItem = CType(sender, NodeTypeMenuItem)
        Me.Cursor = Cursors.WaitCursor
        Try
            Select Case cMenuItem.pCommand
                Case NodeTypeMenuItem.BExCommand.DisplayNodetypeProperties
                    ctmNode_MenuItemDoubleClick(lbxNodeTypes, Nothing)
            End Select
        Catch ex As Exception
            Trace.WriteLine("BExHWindCharacteristicProperties.ctmNodeMenuItem_click" & vbCr & ex.Message & vbCr & ex.StackTrace)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Also handles double-clicks on the node type list, opening the node type properties window
    ''' with its bound row.
    ''' </summary>
    Private Sub ctmNode_MenuItemDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxNodeTypes.DoubleClick
        If Not TypeOf sender Is ListBox Then Exit Sub
        Dim cListBox As ListBox = CType(sender, ListBox)
        If cListBox.SelectedItem Is Nothing Then Exit Sub

        Dim cNodeType As BExNodeType = pDimension.NodeTypes.Item(CStr(cListBox.SelectedValue))

        Dim cProperties As Form = New BExHWindNodeTypeProperties(cNodeType, CType(cListBox.SelectedItem, DataRowView).Row)
        cProperties.ShowDialog()
        cProperties.Dispose()
    End Sub

    ''' <summary>
    ''' Shows the current hierarchy's label on the node type list, since node settings belong to
    ''' that hierarchy. With no dimension or no current hierarchy, the "!!" key is formatted.
    ''' </summary>
    Private Sub lbxNodeTypes_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles lbxNodeTypes.MouseHover
        Dim cCurrentHierarchyKey As String = Nothing
        If pDimension Is Nothing OrElse pDimension.CurrentHierarchy Is Nothing Then
            cCurrentHierarchyKey = "!!"
        Else
            cCurrentHierarchyKey = pDimension.CurrentHierarchy.Key
        End If
        ttpChaProp.SetToolTip(lbxNodeTypes, BExAddInTexts.Hierarchy & " " & HierarchyText(cCurrentHierarchyKey))
    End Sub

    ''' <summary>
    ''' Accepts only a DragContext payload. The drop target index comes from the screen coordinates
    ''' in the event, and a drop within the same list reselects the entry at its new index.
    ''' </summary>
    Private Sub lbx_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles lbxAttributePool.DragDrop, lbxDisplayedAttributes.DragDrop
        If Not TypeOf sender Is ListBox Then Exit Sub
        Dim cTargetListbox As System.Windows.Forms.ListBox = CType(sender, ListBox)
        If cTargetListbox Is Nothing Then Exit Sub

        If Not e.Data.GetDataPresent(GetType(DragContext)) Then Exit Sub
        Dim cDragContext As DragContext = CType(e.Data.GetData(GetType(DragContext)), DragContext)
        If cDragContext Is Nothing Then Exit Sub

        Dim cSourceIndex As Integer = cDragContext.Index
        ' IndexFromPoint returns -1 when the drop point is below the last item. That value is
        ' passed on to HelperListBox as the target index.
        Dim cTargetIndex As Integer = cTargetListbox.IndexFromPoint(cTargetListbox.PointToClient(New Point(e.X, e.Y)))

        HelperListBox.MoveItemSourceToTarget(cDragContext.ListBox, cTargetListbox, cSourceIndex, cTargetIndex)

        If cDragContext.ListBox.Name = cTargetListbox.Name Then cTargetListbox.SelectedIndex = cTargetIndex
    End Sub

    Private Sub lbx_DragDropCancel()
        pDragStart = False
    End Sub

    Private Sub lbx_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles lbxAttributePool.DragOver, lbxDisplayedAttributes.DragOver
        e.Effect = DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' A single left press arms a drag, and a single right press selects the item under the cursor
    ''' so the context menu acts on it. Any press with more than one click opens the attribute
    ''' properties window.
    ''' </summary>
    Private Sub lbx_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lbxAttributePool.MouseDown, lbxDisplayedAttributes.MouseDown
        If e.Clicks = 1 Then
            If e.Button = MouseButtons.Left Then
                pDragStart = True
            ElseIf e.Button = MouseButtons.Right Then
                If TypeOf sender Is ListBox Then
                    Dim cListBox As ListBox = CType(sender, ListBox)
                    ' The cursor position is used because the context menu reads SelectedIndex, so
                    ' the clicked item must be selected before the menu pops up.
                    Dim cPoint As Point = cListBox.PointToClient(Cursor.Position)
                    Dim cIndex As Integer = cListBox.IndexFromPoint(cPoint)
                    cListBox.SelectedIndex = cIndex
                    cListBox.Focus()
                End If
            End If
        Else
            ctmChaMenuItem_DoubleClick(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' The flag is cleared before any check, so only the first move after a press can start a drag.
    ''' A drag needs the left button held, a selected item and an item under the mouse.
    ''' </summary>
    Private Sub lbx_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lbxAttributePool.MouseMove, lbxDisplayedAttributes.MouseMove
        If Not pDragStart Then Exit Sub
        pDragStart = False
        If Not ((e.Button And MouseButtons.Left) = MouseButtons.Left) Then Exit Sub
        If Not TypeOf sender Is ListBox Then Exit Sub

        Dim cDragContext As New DragContext
        cDragContext.ListBox = CType(sender, ListBox)
        If cDragContext.ListBox.SelectedItem Is Nothing Then Exit Sub
        ' Index is the item under the mouse, while Attribute is the selected row. lbx_DragDrop
        ' moves by Index.
        cDragContext.Index = cDragContext.ListBox.IndexFromPoint(e.X, e.Y)
        cDragContext.Attribute = CType(cDragContext.ListBox.SelectedItem, DataRowView).Row
        cDragContext.ListBox.PointToClient(New Point(e.X, e.Y))
        If cDragContext.Index = -1 Then Exit Sub
        Dim cDragDropEffects As DragDropEffects = cDragContext.ListBox.DoDragDrop(cDragContext, DragDropEffects.Move)
    End Sub

    ''' <summary>
    ''' A hierarchic sort takes neither a sort object nor a direction, so both are disabled while it
    ''' is selected.
    ''' </summary>
    Private Sub drdnSortType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles drdnSortType.SelectedIndexChanged
        Dim cSortType As BExDimension.BExSortType = CType(drdnSortType.SelectedValue, BExDimension.BExSortType)
        If cSortType = BExDimension.BExSortType.hierarchic Then
            drdnSortObject.Enabled = False
            drdnSortDirection.Enabled = False
        Else
            drdnSortObject.Enabled = True
            drdnSortDirection.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' While a list has focus, Enter triggers the button that moves its selection to the other
    ''' list. Leaving the list gives Enter back to OK.
    ''' </summary>
    Private Sub lbxAttributePool_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles lbxAttributePool.GotFocus
        Me.AcceptButton = btnMoveRight
    End Sub

    Private Sub lbxAttributePool_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles lbxAttributePool.LostFocus
        Me.AcceptButton = btnOkay
    End Sub

    Private Sub lbxDisplayedAttributes_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles lbxDisplayedAttributes.GotFocus
        Me.AcceptButton = btnMoveLeft
    End Sub

    Private Sub lbxDisplayedAttributes_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles lbxDisplayedAttributes.LostFocus
        Me.AcceptButton = btnOkay
    End Sub
#End Region

End Class
