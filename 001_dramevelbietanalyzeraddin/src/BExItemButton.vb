Option Explicit On

Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Text.RegularExpressions
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication

<CLSCompliant(False)> _
Public Class BExItemButton
  Inherits BExExcelItem

#Region "TYPE DECLARATIONS"

  Public Structure NameIndexValue
    Public Name As String
    Public Index As String
    Public Value As String

    Public Overrides Function ToString() As String
      Return Name & " " & Index & " " & Value
    End Function
  End Structure

#End Region ' TYPE DECLARATIONS

#Region "MEMBER VARIABLES"

  Private pButtonText As String = Nothing
  Private pCommandAttributes As NameIndexValue()
  Private pCommandRangeAddress As String = Nothing
  Private pShapeFileName As String = Nothing
  Private pButtonAddress As String = ""
  Private pNewResult As Boolean = False
  Private pObjectPositioning As Integer

#End Region ' MEMBER VARIABLES

#Region "CONSTRUCTION/DISPOSAL"

  Public Sub New()
    MyBase.New()
  End Sub

#End Region ' CONSTRUCTION/DISPOSAL

#Region "BExITEM OVERRIDES"

  Protected Overrides Sub CreateStandardContextMenu()
    ' TEST: Dieses Item hat kein Context Menu mehr. Wir machen deshalb nichts mehr.
  End Sub

  Protected Overrides Sub CreateDesignShape(ByVal iParameter As BExParameter)
    MyBase.CreateDesignShape(iParameter)
    ' Backend darf nur den Index übergeben, wenn wirklich eine Index gesetzt werden soll.
    ' Ansonsten wird der Button oben links postioniert.
    iParameter.Add("OVERWRITE_BUTTON_POSITION", "X")
  End Sub

  Protected Overrides Function GetAttributes() As BExDeSer_ItemProp()
    Dim sAttributes As New ArrayList
    Dim Attr As BExDeSer_ItemProp
    Dim i As Integer

    Try
      sAttributes.AddRange(MyBase.GetAttributes())
    Catch e As ArgumentNullException
      ' empty attributes is allowed
    End Try

    ' Scalar settings use attribute index 0. SPECIFY_POSITIONING is always sent empty.
    Attr.Index = 0
    Attr.Name = "BUTTONTEXT"
    Attr.Value = pButtonText
    sAttributes.Add(Attr)
    Attr.Index = 0
    Attr.Name = "SPECIFY_POSITIONING"
    Attr.Value = ""
    sAttributes.Add(Attr)
    Attr.Index = 0
    Attr.Name = "COMMAND_RANGE_ADDRESS"
    Attr.Value = pCommandRangeAddress
    sAttributes.Add(Attr)

    ' Each command gets its own attribute number, starting at 1, shared by its COMMAND_NAME,
    ' COMMAND_INDEX and COMMAND_VALUE entries. SetAttributes pairs them back by that number.
    ' Attr is a structure, so each Add stores a boxed copy, and reusing Attr does not change
    ' earlier entries.
    For Each na As NameIndexValue In pCommandAttributes
      i = i + 1
      Attr.Index = i
      Attr.Name = "COMMAND_NAME"
      Attr.Value = na.Name
      sAttributes.Add(Attr)
      Attr.Index = i
      Attr.Name = "COMMAND_INDEX"
      Attr.Value = na.Index.ToString
      sAttributes.Add(Attr)
      Attr.Index = i
      Attr.Name = "COMMAND_VALUE"
      Attr.Value = na.Value
      sAttributes.Add(Attr)
    Next

    ' A placement of 0 is never written, so the PLACEMENT attribute is left out until a
    ' placement has been taken from the button.
    If pObjectPositioning <> 0 Then
      Attr.Index = 0
      Attr.Name = "PLACEMENT"
      Attr.Value = CStr(pObjectPositioning)
      sAttributes.Add(Attr)
    End If

    Return CType(sAttributes.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
  End Function

#End Region ' BExITEM OVERRIDES

#Region "BExEXCELITEM OVERRIDES"

  Protected Overrides Sub OnDelete()
    ' DeleteMe raised during cleanup is swallowed so the base deletion still runs.
    Try
      DeleteButton()
    Catch b As BExItem.DeleteMe
    End Try

    MyBase.OnDelete()
  End Sub

  Protected Overrides Sub OnDispose()
    pButtonText = Nothing
    pCommandAttributes = Nothing
    pCommandRangeAddress = Nothing
    pShapeFileName = Nothing
    pNewResult = False
    pButtonAddress = ""

    MyBase.OnDispose()
  End Sub

  Protected Overrides Sub OnF4ValueHelp(ByVal iRange As Object, ByRef cHandled As Boolean)
    MyBase.OnF4ValueHelp(iRange, cHandled)
  End Sub

  Protected Overrides Sub OnIconClickThreaded(ByVal iShape As BExShape)
    If Application.Workbook.Activesheet.Name <> WorksheetName Then
      ' Button clicked on another sheet than designed (CopyTo). 
      ' Execute button only on the sheet on which the layout is designed.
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

  Protected Overrides Sub OnNewResultSet()
    GetButtonValues()
  End Sub

  Protected Overrides Sub OnRender(Optional ByVal iForceRendering As Boolean = False)
    RenderButton()
  End Sub

  Protected Overrides Sub OnRenderClearOldRange()
    MakeButtonInvisible()
  End Sub

  Protected Overrides Sub OnRendered(ByVal iItem As BExItem)
    MyBase.OnRendered(iItem)
  End Sub

  Protected Overrides Function SupportsFloating() As Boolean
    ' Placement uses Excel's XlPlacement values. 2 moves with cells and 3 is free floating; 1
    ' moves and sizes with cells and does not count as floating.
    If Placement = 3 Or Placement = 2 Then
      ' two cells anchored and don't move or size with cells or behind - ignore all column/row changes
      ' one cell anchor - ignore all column/row changes
      Return True
    Else
      Return False
    End If
  End Function

  Protected Overrides Sub OnSwitchToDesignMode()
    Dim oButton As Object

    ' With protected drawing objects, the button stays as it is and no geometry is captured.
    If DrawingObjectsProtected Then
      ' The CreateControl command can insert button at reference cell
      ' even if the worksheet is protected with drawings objects flag.
      ' This is a workaround.
      Exit Sub
    End If

    ' The run-mode button's geometry and placement are captured before it is hidden, so the next
    ' switch to runtime can use them.
    oButton = Button
    If Not oButton Is Nothing Then
      pButtonPosition.Left = CDbl(oButton.Left)
      pButtonPosition.Top = CDbl(oButton.Top)
      pButtonPosition.Width = CDbl(oButton.Width)
      pButtonPosition.Height = CDbl(oButton.Height)
      Placement = CInt(oButton.Placement)
    End If

    SetButtonVisible(False)

    ' Only move-only or free-floating buttons hand their geometry to the design shape. Other
    ' placements leave the design shape as it is.
    If pObjectPositioning = 3 Or pObjectPositioning = 2 Then
      Dim control As Object = DesignShape.Control

      If Not control Is Nothing Then

        control.Width = pButtonPosition.Width
        control.Height = pButtonPosition.Height
        control.Top = pButtonPosition.Top
        control.Left = pButtonPosition.Left

      End If
    End If

  End Sub

  Protected Overrides Sub OnSwitchToRuntimeMode()
    ' The design shape's geometry, possibly changed in design mode, becomes the button position
    ' used for rendering.
    Dim control As Object = DesignShape.Control

    If Not control Is Nothing Then
      pButtonPosition.Left = CDbl(control.Left)
      pButtonPosition.Top = CDbl(control.Top)
      pButtonPosition.Width = CDbl(control.Width)
      pButtonPosition.Height = CDbl(control.Height)
    End If

    If DrawingObjectsProtected Then
      ' The CreateControl command can insert button at reference cell
      ' even if the worksheet is protected with drawings objects flag.
      ' This is a workaround.
      Try
        SetButtonVisible()
      Catch ex As Exception
        Trace.WriteLine("BexItemButton.OnSwitchToRuntimeMode: " & ex.Message)
      End Try
      Exit Sub
    End If

    If Button Is Nothing Then       ' obviously the button was deleted
      ' To avoid an endless loop...
      ' ...create button even if value range is empty
      RenderButton()
    End If
    ' ...this is possible because the button remains in the renderer.dll, even if the range is empty and the button is empty
    SetButtonVisible()
  End Sub

  Protected Overrides Sub SetAttributes(ByVal iParameter As BExParameter)
    Dim oButton As Object
    Dim oRange As Object
    Dim sOverwriteButtonPosition As String
    Dim NameValueIndex As NameIndexValue
    Dim htNameValueIndexList As IDictionary
    Dim IndexList As ArrayList
    Dim propertyValue As Double
    Dim indexValue As Integer

    MyBase.SetAttributes(iParameter)

    pButtonText = iParameter.Item("BUTTONTEXT", 0)
    pCommandRangeAddress = iParameter.Item("COMMAND_RANGE_ADDRESS", 0)

    oButton = Button
    oRange = Range

    ' Geometry comes from the existing button, or from the item's range when no button exists
    ' yet. It is passed on through the parameter as WIDTH, HEIGHT, LEFT and TOP.
    If Not oButton Is Nothing Then
      pButtonPosition.Top = CDbl(oButton.Top)
      pButtonPosition.Left = CDbl(oButton.Left)
      pButtonPosition.Width = CDbl(oButton.Width)
      pButtonPosition.Height = CDbl(oButton.Height)
    Else
      pButtonPosition.Top = CDbl(oRange.Top)
      pButtonPosition.Left = CDbl(oRange.Left)
      pButtonPosition.Width = CDbl(oRange.Width)
      pButtonPosition.Height = CDbl(oRange.Height)
    End If
    iParameter.Add("WIDTH", CStr(pButtonPosition.Width))
    iParameter.Add("HEIGHT", CStr(pButtonPosition.Height))
    iParameter.Add("LEFT", CStr(pButtonPosition.Left))
    iParameter.Add("TOP", CStr(pButtonPosition.Top))

    ' Read the optional command parameters for the button position    
    sOverwriteButtonPosition = iParameter.Item("OVERWRITE_BUTTON_POSITION", 0)
    ' CreateDesignShape sets this flag. The design shape is only moved or resized when its
    ' control is not locked.
    If sOverwriteButtonPosition <> "" Then
      If DesignShape.Control.locked = False Then
        propertyValue = CDbl(iParameter.Item("WIDTH", 0))
        DesignShape.Control.width = propertyValue
        propertyValue = CDbl(iParameter.Item("HEIGHT", 0))
        DesignShape.Control.height = propertyValue
        propertyValue = CDbl(iParameter.Item("TOP", 0))
        DesignShape.Control.top = propertyValue
        propertyValue = CDbl(iParameter.Item("LEFT", 0))
        DesignShape.Control.Left = propertyValue
      End If
    End If

    ' Only the numbers under COMMAND_NAME drive the loop, so an index or value without a
    ' matching name is not read.
    htNameValueIndexList = iParameter.ItemList("COMMAND_NAME")
    IndexList = New ArrayList

    ' List of of button commands
    For Each indexValue In htNameValueIndexList.Keys
      NameValueIndex.Name = iParameter.Item("COMMAND_NAME", indexValue)
      NameValueIndex.Index = iParameter.Item("COMMAND_INDEX", indexValue)
      NameValueIndex.Value = iParameter.Item("COMMAND_VALUE", indexValue)
      IndexList.Add(NameValueIndex)
    Next
    pCommandAttributes = CType(IndexList.ToArray(GetType(NameIndexValue)), NameIndexValue())
  End Sub

  Protected Overrides Sub SetDataProvider(ByVal iDataProvider As String)
    MyBase.SetDataProvider(iDataProvider)
  End Sub

  Protected Overrides Sub SetDefaultProperties()
    MyBase.SetDefaultProperties()
  End Sub

#End Region ' BExEXCELITEM OVERRIDES

#Region "PRIVATE IMPLEMENTATION"

  Private Sub MakeButtonInvisible()
    DeleteLegacyButton()
    ' ClearAddress needs the old value, so the stored address is cleared before it is reset to
    ' "".
    ClearAddress(pButtonAddress, True, True)
    pButtonAddress = ""
    ClearAddress(RangeAddress, True, True)

    Dim oButton As Object = Button
    ' The button may already be gone. Lookup and COM failures while hiding it are ignored.
    Try
      If oButton IsNot Nothing Then
        oButton.Visible = False
      End If
    Catch ex As ArgumentException
    Catch ex As System.Runtime.InteropServices.COMException
    Catch ex As NullReferenceException
    End Try
  End Sub

  Private Sub DeleteButton()
    DeleteLegacyButton()
    ClearAddress(pButtonAddress, True, True)
    pButtonAddress = ""
    ClearAddress(RangeAddress, True, True)

    Dim oButton As Object = Button
    ' Same cleanup as MakeButtonInvisible, but the button is deleted rather than hidden.
    ' Failures are ignored for the same reason.
    Try
      If oButton IsNot Nothing Then
        oButton.Delete()
      End If
    Catch ex As ArgumentException
    Catch ex As System.Runtime.InteropServices.COMException
    Catch ex As NullReferenceException
    End Try
  End Sub

  Private Sub DeleteLegacyButton()
    Try
      ' this will only work for the upgraded buttons 
      Worksheet.OLEObjects.Item(Name).Delete()
    Catch e As System.Runtime.InteropServices.COMException
    Catch e As ArgumentException
    End Try
  End Sub

  Private Sub GetButtonValues()
    pNewResult = True
  End Sub

  Private Sub RenderButton()
    If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.design Then
      Exit Sub
    End If

    Dim oRange As Object = Range
    ' Without a range, the item removes itself from the application instead of rendering.
    If oRange Is Nothing Then
      Application.Items.Delete(Name)
      Exit Sub
    End If

    CreateButton(oRange)

    ' pNewResult marks a new result set since the last render. GetButtonValues sets it, and it
    ' is cleared only after CreateButton returns.
    pNewResult = False
  End Sub

  ''' <summary>
  ''' Puts the Forms button at the button position (the item's range, or where the button stood
  ''' in design mode). A click runs the macro that the code generation writes into the sheet's
  ''' module (Name_Click), which raises the workbook's ButtonClick.
  ''' </summary>
  Private Sub CreateButton(ByVal iRange As Object)
    Dim oButton As Object = Button
    If oButton Is Nothing Then
      oButton = Worksheet.Buttons.Add(pButtonPosition.Left, pButtonPosition.Top, pButtonPosition.Width, pButtonPosition.Height)
      oButton.Name = Name
      oButton.OnAction = Worksheet.CodeName & "." & Name & "_Click"
      If Placement <> 0 Then oButton.Placement = Placement
    End If
    oButton.Visible = True
    oButton.Caption = pButtonText
    pButtonAddress = iRange.Address
  End Sub

  ''' <summary>
  ''' Diese Funktion wird ausschliesslich im RuntimeModus benötigt. Und zwar muss 
  ''' das Setzen des Visible Flags, vor dem Render Vorgang erfolgen. Darum ist dies 
  ''' in OnSwitchToRuntimeMode nicht möglich (zB bei Refresh all).
  ''' SetVisible
  ''' </summary>
  Private Sub SetButtonVisible(Optional ByVal iVisible As Boolean = True)
    Dim oButton As Object = Button

    If oButton Is Nothing Then
      Exit Sub
    End If

    oButton.Visible = iVisible
  End Sub

  Protected Overrides Function CheckIfItemButton() As Boolean
    Return True
  End Function

  ''' <summary>
  ''' ExtractIndex takes the last number sequence appearing in string and returns
  ''' it as an integer.
  ''' Standardfall: Index des Commands.Kann auf jeden Fall komplett fehlen oder ungültig sein.
  ''' </summary>
  Private Shared Function ExtractIndex(ByVal iString As String, Optional ByVal bFlag As Boolean = False) As Integer
    ' Only the last "_digits" match counts, so "NAME_1_12" gives 12. Without a match the result
    ' is 0. With bFlag set, the whole string goes through CInt instead, and CInt throws if the
    ' string is not numeric.
    Dim Regex As New Regex("_(\d+)")
    If Regex.IsMatch(iString) Then
      Dim Matches As MatchCollection = Regex.Matches(iString)
      Return Integer.Parse(Matches(Matches.Count - 1).Captures(0).Value.Substring(1))
    End If
    ' Spezialfall: wenn ein Wert drin steht dann soll der gesamte String zurück gegeben werden.
    If bFlag Then Return CInt(iString)
    Return 0
  End Function

  Private Shared Function ExtractName(ByVal iString As String) As String
    Dim Regex As New Regex("_(\d+)")
    If Regex.IsMatch(iString) Then
      Dim Matches As MatchCollection = Regex.Matches(iString)
      ' Cuts at the start of the last "_digits" match, so "NAME_1_12" becomes "NAME_1". A name
      ' without such a suffix is returned unchanged.
      Return iString.Substring(0, Matches(Matches.Count - 1).Captures(0).Index)
    End If
    Return iString
  End Function

  Private Sub oBExApplication_ButtonClick(ByVal iButtonName As String) Handles oBExApplication.ButtonClick
    Try

      ' component name
      If iButtonName <> Name Then
        Exit Sub
      End If

      BExUserInteraction.ProcessUserInteraction(AddressOf oBExApplication_ButtonClick, BExUserInteraction.BExStepType.IconClicked)

    Catch ex As BExApplication.BExConnectionLostException
      Dim oBExServerError As New BExServerError(ex)
      oBExServerError.ShowDialog()
    Catch ex As Exception
      ' es wird eine Meldung angezeigt: Trace oder Fehler-Dialog
      BExConnect.Application_UnhandledException(ex)
    End Try
  End Sub

  Private Sub oBExApplication_ButtonClick()
    Dim parameter As BExParameter
    Dim parameters As BExParameter()
    ' Groups are keyed by the integer command index and are sent in ascending index order. Every
    ' command with the same index ends up in one BExParameter, whether it comes from the
    ' settings or from the command range. For example, indexes 2, 1, 2 give two groups sent as
    ' [1, 2], and the second group holds both index-2 commands.
    Dim parameterSortedList As New SortedList()

    If Not CommunicationFactory.Connected Then
      ' A log-on is attempted only when not connected. If it does not connect, the click ends
      ' without sending anything.
      BExConnect.LogOn()
      If Not CommunicationFactory.Connected Then
        Exit Sub
      End If
    End If

    If Not Application.ServerStateExists Then
      ' Der Button hat eine ServerAktion im Backend aufgrund von variablen
      ' angestossen. Jedoch existiert noch kein Command-Stack, da die 
      ' Variable noch nicht im de-Serialize behandelt worden ist.
      BExConnect.Cursor = BExConnect.MousePointer.Wait
      Application.Synchronize = True
      BExApplication.bButtonClickProcess = True
      ' The server state is checked again after synchronisation is requested. If it is still
      ' missing, the click ends here and nothing is sent.
      If Not Application.ServerStateExists Then
        Exit Sub
      End If
    End If

    Dim command As NameIndexValue
    Dim commands As NameIndexValue()
    Dim i As Integer
    Dim s As System.String
    Dim v As System.String


    For Each command In pCommandAttributes 'attribute
      Try
        'defaulting the index when casting to 0 if the index is null, negative, or not a number
        i = Integer.Parse(command.Index)
      Catch ex As InvalidCastException
        i = 0
        Trace.WriteLine("BexItemButton.OnButtonClic-01k: " & ex.Message)
      Catch ex As FormatException
        i = 0
        Trace.WriteLine("BexItemButton.OnButtonClic-01k: " & ex.Message)
      End Try

      If Not command.Name Is Nothing Then
        s = command.Name.Replace(vbCr, "").Replace(vbLf, "") ' making sure the command name is clean
      Else
        s = ""
      End If
      If Not command.Value Is Nothing Then
        v = command.Value.Replace(vbLf, "").Replace(vbCr, "")
      Else
        v = ""
      End If

      ' creating and append a new parameter group if the index is not in the parameter collection 
      If Not parameterSortedList.Contains(i) Then
        parameter = New BExParameter()
        parameter.Add("WORKBOOK_NAME", Application.Name)
        parameterSortedList.Add(i, parameter)
      End If

      ' adding the command to the parameter
      If Not command.Name = "" Then
        ' retrieving the parameter corresponding to the index and adding the new command value.
        parameter = CType(parameterSortedList.Item(i), BExParameter)

        ' FILTER_VALUE_EXT and FILTER_IOBJNM keep their name whole and take the command's group
        ' number as their index. CStr(i) has no underscore, so ExtractIndex falls through to
        ' CInt, and group 2 gives index 2. All other names carry their own index as a trailing
        ' "_n" suffix.
        If s = "FILTER_VALUE_EXT" Or s = "FILTER_IOBJNM" Then
          ' Der Name wird aufgeteilt in Wertname und Index. Hier wird nicht dem Index nach zugeordnet,
          ' sondern umgekehrt die Elem, die denselben Index haben, zusammengeschlossen (Sortiert (nach Eingabe?)), 
          ' und von 1 weg durchgenumeriert.
          parameter.Add(ExtractName(s), ExtractIndex(CStr(i), True), v)
        Else
          ' Der Name wird aufgeteilt in Wertname und Index. Hier wird die Nummer des Werteindex als Index übernommen
          parameter.Add(ExtractName(s), ExtractIndex(s, False), v)
        End If

      End If
    Next

    ' Commands from the sheet range are read at click time, so editing those cells changes what
    ' the next click sends. They are added after the stored commands, into the same groups by
    ' index.
    commands = CommandRange

    If Not commands Is Nothing Then

      For Each command In CommandRange
        ' An empty index cell reads as Nothing, and Integer.Parse then throws
        ' ArgumentNullException. That exception places the row in group 0.
        Try
          'defaulting the index when casting to 0 if the index is null, negative, or not a number
          i = Integer.Parse(command.Index)
        Catch ex As InvalidCastException
          i = 0
          Trace.WriteLine("BexItemButton.OnButtonClic-01k: " & ex.Message)
        Catch ex As ArgumentNullException
          i = 0
          Trace.WriteLine("BexItemButton.OnButtonClic-01k: " & ex.Message)
        Catch ex As FormatException
          i = 0
          Trace.WriteLine("BexItemButton.OnButtonClic-01k: " & ex.Message)
        End Try

        If Not command.Name Is Nothing Then
          s = command.Name.Replace(vbCr, "").Replace(vbLf, "") ' making sure the command name is clean
        Else
          s = ""
        End If
        If Not command.Value Is Nothing Then
          v = command.Value.Replace(vbLf, "").Replace(vbCr, "")
        Else
          v = ""
        End If

        ' creating and append a new parameter group if the index is not in the parameter collection 
        If Not parameterSortedList.Contains(i) Then
          parameter = New BExParameter()
          parameter.Add("WORKBOOK_NAME", Application.Name)
          parameterSortedList.Add(i, parameter)
        End If

        ' adding the command to the parameter
        If Not command.Name = "" Then
          ' retrieving the parameter corresponding to the index and adding the new command value.
          parameter = CType(parameterSortedList.Item(i), BExParameter)
          parameter.Add(ExtractName(s), ExtractIndex(s, False), v)
        End If
      Next
    End If

    ' adding all button parameters from the sorted list in the ArrayParameters
    Dim a As New ArrayList()
    For Each parameter In parameterSortedList.Values
      a.Add(parameter)
    Next
    parameters = CType(a.ToArray(GetType(BExParameter)), BExParameter())

    ' All groups go to the server in one call, in index order.
    BExThreads.Process(parameters, "", Application)

    ' Die Statusbar anzeigen
    If Application.Messages.Count > 0 Then
      BExStatusBar.Hook()
    End If
  End Sub

  Private Sub oBExApplication_CodeGeneration() Handles oBExApplication.CodeGeneration
    Try
      ' Protection 1 is a locked VB project, which cannot be written to. An info message is
      ' shown instead.
      If Not (Application.Workbook.VBProject.Protection = 1) Then
        With Application.Workbook.VBProject.VBComponents.Item(Me.Worksheet.CodeName)
          ' The macro is only added when no line already contains Name_Click(), so repeated code
          ' generation does not duplicate it. The generated Sub forwards the click with the
          ' sheet name and the item name.
          If Not .CodeModule.Find(Me.Name & "_Click()", 1, 1, .CodeModule.CountOfLines, 1000) Then
            Dim sb As New Text.StringBuilder()
            sb.Append("Public Sub " & Me.Name & "_Click()" & vbLf)
            sb.Append("  Dim BEx1 As Object" & vbLf)
            sb.Append("  Set BEx1 = Application.Run(""BExAnalyzer.xla!GetBEx"")" & vbLf)
            sb.Append("  Call BEx1.RaiseButtonClick(Parent.Name, """ & Me.Name & """)" & vbLf)
            sb.Append("End Sub" & vbLf)
            .CodeModule.AddFromString(sb.ToString)
          End If
        End With
      Else
        Application.Messages.AddRenderMessage(BExAddInTexts.VisualBasicProjectIsProtected, BExMessage.MessageType.InfoMessage, "BExItemButton - " & Me.Name, "128", "RSR_EXCEL_RUNTIME", True, "", "", "", "")
      End If
    Catch ex As Runtime.InteropServices.COMException
      ' A COMException while accessing the VB project is reported as a render error message
      ' rather than raised.
      Application.Messages.AddRenderMessage(BExAddInTexts.AccesstoVisualbasicprojectfailed, BExMessage.MessageType.ErrorMessage, "BExItemButton - " & Me.Name, "102", "RSR_EXCEL_RUNTIME", True, "", "", "", "")
    Catch ex As BExItem.DeleteMe
      Application.Items.Delete(Me.Name)
    Catch ex As Exception
      Throw New Exception("CriticalProgramError", ex)
    End Try
  End Sub

  Private Sub oBExApplication_SheetBeforeRightClick(ByVal iSheetName As String, ByVal iRange As Object, ByRef cCancel As Boolean) Handles oBExApplication.SheetBeforeRightClick
    ' Right-clicks are ignored while the item is being deleted.
    If oIsDeleting Then
      Exit Sub
    End If

    Try
      ' we call a contextmenu for the button
      ' because we already lost the original mouse right click where this function is called
      ' we take the current position of mouse for the designcontextmenu
      Dim bResult As Boolean = False
      If Not iRange Is Nothing Then
        ' Only right-clicks inside the item's range are handled. The menu is shown only in
        ' design mode, but Excel's own menu is cancelled in every mode.
        bResult = IsSubSet(Range, iRange)
      End If
      If bResult Then
        Dim he As Integer
        Dim wi As Integer

        he = CInt(iRange.Column - Range.Column + 1)
        wi = CInt(iRange.Row - Range.Row + 1)
        Dim xPos As Integer = System.Windows.Forms.Cursor.Position.X
        Dim yPos As Integer = System.Windows.Forms.Cursor.Position.Y
        Dim contextMenu As New BExItemButtonContextMenu(Me)
        If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.design Then
          If Not iRange Is Nothing Then
            contextMenu.ShowDesignContextMenu(iRange.Areas, xPos, yPos)
          End If
        End If
        cCancel = True
      End If
    Catch ex As BExItem.DeleteMe
      Application.Items.Delete(Me.Name)
    End Try
  End Sub

#End Region ' PRIVATE IMPLEMENTATION

#Region "PROTECTED PROPERTIES"

  Public Overrides ReadOnly Property PossibleContextMenuEntries() As BExItemContextMenu.BExEntries()
    Get
      ' The item offers no standard entries; the right-click handler shows its own menu.
      Return Nothing
    End Get
  End Property

  Protected Overrides ReadOnly Property DesignShapeTemplateName() As String
    Get
      Return BExSharedImageList.FileName(BExSharedImageList.BExImage.BEx_Button_Designmode)
    End Get
  End Property

  Protected Overrides ReadOnly Property PropertiesForm() As System.Windows.Forms.Form
    Get
      ' A new properties form is created on each read.
      Return New BExItemButtonProperties(Me)
    End Get
  End Property

#End Region ' PROTECTED PROPERTIES

#Region "INTERNAL PROPERTY ASS0CIATIONS"

  Protected Friend Property ButtonText() As String
    Get
      Return pButtonText
    End Get
    Set(ByVal Value As String)
      pButtonText = Value
    End Set
  End Property

  Protected Friend Property CommandAttributes() As NameIndexValue()
    Get
      Return pCommandAttributes
    End Get
    Set(ByVal Value As NameIndexValue())
      pCommandAttributes = Value
    End Set
  End Property

  Protected Friend Property CommandRangeAddress() As String
    Get
      Return pCommandRangeAddress
    End Get
    Set(ByVal Value As String)
      pCommandRangeAddress = Value
    End Set
  End Property

  Protected Friend Property ShapeFileName() As String
    Get
      Return pShapeFileName
    End Get
    Set(ByVal Value As String)
      pShapeFileName = Value
    End Set
  End Property

#End Region ' INTERNAL PROPERTY ASS0CIATIONS

#Region "PRIVATE PROPERTIES"

  Private ReadOnly Property Button() As Object
    Get
      Dim oControl As Object = Nothing

      ' Worksheet.Buttons is tried first, then Worksheet.Shapes. A missing object yields Nothing
      ' rather than an error.
      If oControl Is Nothing Then
        ' the button is no longer an EmbeddedControl but it may be there from a former version
        Try
          oControl = Worksheet.Buttons(Name)
        Catch e As ArgumentException
          ' button does not exist - we are happy
        Catch e As System.Runtime.InteropServices.COMException
        End Try
      End If

      If oControl Is Nothing Then
        Try
          oControl = Worksheet.Shapes(Name)
        Catch e As ArgumentException
          ' button does not exist - we are happy
        Catch e As System.Runtime.InteropServices.COMException
        End Try
      End If

      Return oControl
    End Get
  End Property

  Private ReadOnly Property CommandRange() As NameIndexValue()
    Get
      Dim arrayListNewNameIndexValues As New ArrayList()
      Dim nameIndexValues(0) As NameIndexValue
      Dim commandEntry As NameIndexValue
      Dim oRange As Object
      Dim index As Integer

      Try
        ' With no address there are no range commands, and Nothing is returned. Null-reference
        ' and COM errors also return Nothing, while any other error is wrapped.
        If pCommandRangeAddress Is Nothing OrElse pCommandRangeAddress = "" Then Return Nothing

        oRange = BExRange.GetRange(CStr(Application.Workbook.Name), CStr(Worksheet.Name), pCommandRangeAddress)

        ' Columns 1 to 3 of each row hold name, index and value. Rows whose name or value cell
        ' reads as Nothing are skipped, while a row with an empty index is kept.
        For index = 1 To CInt(oRange.Rows.Count)
          commandEntry.Name = CStr(oRange(index, 1).Value)
          commandEntry.Index = CStr(oRange(index, 2).Value)
          commandEntry.Value = CStr(oRange(index, 3).Value)
          ' Wenn Name oder Value nichts enthält => nicht übernehmen
          If (Not commandEntry.Name Is Nothing) And (Not commandEntry.Value Is Nothing) Then
            arrayListNewNameIndexValues.Add(commandEntry)
          End If
        Next

        nameIndexValues = CType(arrayListNewNameIndexValues.ToArray(GetType(NameIndexValue)), NameIndexValue())

        Return nameIndexValues
      Catch e As NullReferenceException
        Trace.WriteLine("BExItemButton.CommandRange: " & e.Message)
        Return Nothing
      Catch e As System.Runtime.InteropServices.COMException
        Trace.WriteLine("BExItemButton.CommandRange: " & e.Message)
        Return Nothing
      Catch e As Exception
        Throw New Exception("BExItemButton.CommandRange-01", e)
      End Try

    End Get
  End Property

  Friend Property Placement() As Integer
    Get
      Return pObjectPositioning
    End Get
    Set(ByVal value As Integer)
      pObjectPositioning = value
    End Set
  End Property

  Protected Friend Property ButtonPositionValue() As BExExcelItem.ButtonPosition
    Get
      Return pButtonPosition
    End Get
    Set(ByVal value As BExExcelItem.ButtonPosition)
      pButtonPosition = value
    End Set
  End Property
#End Region ' PRIVATE PROPERTIES

End Class ' BExItemButton
