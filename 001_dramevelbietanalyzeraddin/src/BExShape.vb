' Wraps picture shapes on Excel worksheets through late-bound COM and keeps one shared registry of
' all wrappers, keyed by shape name, "!" and the application name. A wrapper is built either by
' inserting an image file from the images folder or by wrapping a shape that already exists. Both
' constructors add the wrapper to the registry and subscribe to the parent item's Remove event, so
' the item's entries leave the registry when the item is removed. RaiseClicked forwards a Clicked
' event only while Excel events are enabled. DeleteObsoleteShapes compares the registry with a
' workbook's sheets and deletes prefixed shapes that no wrapper refers to, and ChangeKeys rewrites
' registry keys when the text after "!" changes.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Drawing

Imports dramevel.bi.et.analyzer.core
Imports dramevel.bi.et.analyzer.api

<CLSCompliant(False)> _
Public Class BExShape

#Region "Exceptions"
  ''' <summary>
  ''' Thrown when the sheet's workbook name or the application name cannot be read, or when
  ''' AddPicture fails on both attempts; CreateShapeFromFile rethrows it unchanged but wraps every
  ''' other exception.
  ''' </summary>
  Friend Class FailedToAddPicture
    Inherits System.Exception
    Friend Sub New()
    End Sub
  End Class

  Friend Class ExcelShapeNotExist
    Inherits System.Exception
    Friend Sub New()
    End Sub
  End Class
#End Region

  ''' <summary>
  ''' The value is written straight to the Excel shape's Placement, so the numbers follow Excel's
  ''' placement constants.
  ''' </summary>
  Public Enum BExShapePlacement
    MoveAndSize = 1
    Move = 2
    FreeFloating = 3
  End Enum

  Public Enum SortIcon
    SortKey = 0
    SortText = 1
    SortAttributeText = 2
    SortAttributeKey = 3
    SortValue = 4
    Descending = 5
    Ascending = 6
  End Enum

  ''' <summary>
  ''' Raised only from RaiseClicked; the parent is Nothing once RemoveShapes has run for this shape.
  ''' </summary>
  Public Event Clicked(ByVal iShape As BExShape, ByVal iParent As api.BExItem)

    ''' <summary>
    ''' Moves every registry entry whose key ends in the old name after the last "!" to a key ending
    ''' in the new name, so "BExabc!Book1" becomes "BExabc!Book2" when Book1 is renamed to Book2.
    ''' Keys are collected first and changed afterwards, because a Hashtable cannot be modified
    ''' while its keys are enumerated.
    ''' </summary>
    Friend Shared Sub ChangeKeys(ByVal iOldWorkbookName As String, ByVal iNewWorkbookName As String)
        Dim lKey As String
        Dim lShape As BExShape
        Dim lNewGUID As String
        Dim lChangedShapes As New Hashtable
        Dim lDelList As New ArrayList
        For Each lKey In psShapes.Keys
            ' A key without "!" gives LastIndexOf -1, so the whole key is compared with the old
            ' name.
            If lKey.Substring(lKey.LastIndexOf("!") + 1) = iOldWorkbookName Then
                lShape = CType(psShapes(lKey), BExShape)
                lNewGUID = lKey.Substring(0, lKey.LastIndexOf("!") + 1) & iNewWorkbookName
                lChangedShapes.Add(lNewGUID, lShape)
                If lDelList.Contains(lKey) = False Then lDelList.Add(lKey)
            End If
        Next
        For Each lKey In lDelList
            psShapes.Remove(lKey)
        Next
        For Each lKey In lChangedShapes.Keys
            lShape = CType(lChangedShapes(lKey), BExShape)
            ' If the new key is already taken, the existing entry is kept and the moved shape
            ' drops out of the registry.
            If psShapes.Contains(lKey) = False Then
                psShapes.Add(lKey, lShape)
            End If
        Next
    End Sub
  ''' <summary>
  ''' Shared by all instances; every lookup (Item, Delete, RemoveShapes) and every insert builds the
  ''' key as shape name &amp; "!" &amp; application name, so these must stay in step.
  ''' </summary>
  Private Shared psShapes As IDictionary = New Hashtable ()
  Private pCommand As String
  Private pId As String
  Private WithEvents pParent As api.BExItem

  ''' <summary>
  ''' Handler for the parent's Remove event. It unsubscribes first, then drops every registry entry
  ''' whose parent has the removed item's name and whose application name matches this shape's, not
  ''' only this shape's own entry.
  ''' </summary>
  Private Sub RemoveShapes(ByVal iItem As api.BExItem)
    RemoveHandler pParent.Remove, AddressOf RemoveShapes
    Dim _
      lKeysToDelete As New List(Of String)
    For Each lKey As String In psShapes.Keys
      Dim lShape As BExShape = CType(psShapes(lKey), BExShape)
      If Not lShape.pParent Is Nothing Then
        If lShape.pParent.Name = iItem.Name Then
          If lShape.pName = Me.pName Then
            lKeysToDelete.Add(lKey)
          End If
        End If
      End If
    Next

    ' Removal waits until enumeration is finished, because the Hashtable cannot change while its
    ' keys are enumerated.
    For Each lKey As String In lKeysToDelete
      psShapes.Remove(lKey)
    Next
    Me.pParent = Nothing

  End Sub

  Private pShapeName As String

  ''' <summary>
  ''' DeleteObsoleteShapes treats any sheet shape whose name starts with this prefix, or with its
  ''' second prefix, as created by the tool.
  ''' </summary>
  Private Const cShapePrefix As String = "BEx"

  ''' <summary>
  ''' Called from outside the class; when Excel has events disabled the click is dropped silently.
  ''' </summary>
  Friend Sub RaiseClicked()
    If BExConnect.ExcelApplication.enableevents Then
      RaiseEvent Clicked(Me, Me.pParent)
    End If
  End Sub

#Region "Constructor"
  ''' <summary>
  ''' Runs BExPictureService.Init once, before any shape is created.
  ''' </summary>
  Shared Sub New()
    Call BExPictureService.Init()
  End Sub

  ''' <summary>
  ''' Inserts the image file as a new picture on iSheet and registers it under a fresh name made of
  ''' the prefix and a GUID string. Failures are traced with the file path and rethrown.
  ''' </summary>
  Private Sub New(ByVal iCommand As String, ByVal iSheet As Object, ByVal iFileName As String, ByVal iParent As BExExcelItem, _
                  ByVal iLeft As Integer, ByVal iTop As Integer, Optional ByVal iUrl As String = "", Optional ByVal iScreenTip As String = "", Optional ByVal iPrintObject As Boolean = True, Optional ByVal iPlacement As BExShapePlacement = BExShapePlacement.Move)
    Dim lFileName As String = ""
    pShapeName = cShapePrefix & common.BExGUID.GetGuid25
    If Not iParent Is Nothing Then
      AddHandler iParent.Remove, AddressOf RemoveShapes
    End If
    Dim lWorkbook As Object
    Dim ShapeWasHidden As Boolean

    Try
      lWorkbook = iParent.Application.Workbook

      pId = iFileName
      pCommand = iCommand
      pParent = iParent

      pURl = iUrl

      ' Failing to read either name becomes FailedToAddPicture, which callers can tell apart from
      ' other errors.
      Try
        pWorkbookName = CType(iSheet.Parent.Name(), String)
        pName = iParent.Application.Name
      Catch
        Throw New FailedToAddPicture
      End Try

      lFileName = BExFileUtilities.Images & "\" & iFileName
      ' correct: iSheet.Parent.Windows().Visible = False
      ' but: throws an error in Excel 2000

      Dim lWindowsCount As Integer = lWorkbook.windows.count

      ' Hidden workbook windows are made visible before inserting the picture, and ShapeWasHidden
      ' records whether that happened.
      For lWindows As Integer = 1 To lWindowsCount
        If lWorkbook.windows(lWindows).Visible = False Then
          ShapeWasHidden = True
          lWorkbook.windows(lWindows).Visible = True
        End If
      Next

      ' Excel's AddPicture arguments: not linked to the file, saved with the document, at
      ' iLeft/iTop with a 10 by 10 size. On a COMException the sheet is activated and the call is
      ' tried once more.
      Try
        pShape = iSheet.Shapes.AddPicture(lFileName, False, True, iLeft, iTop, 10, 10)
      Catch ex As Runtime.InteropServices.COMException
        Try
          iSheet.Activate()
          pShape = iSheet.Shapes.AddPicture(lFileName, False, True, iLeft, iTop, 10, 10)
        Catch ex2 As Runtime.InteropServices.COMException
          System.Diagnostics.Trace.WriteLine("BExShape.New: " & ex2.Message)
          Throw New FailedToAddPicture()

        End Try
      End Try


      pShape.ControlFormat.PrintObject = iPrintObject
      pShape.Name = pShapeName
      ' OnAction names the macro Excel runs when the picture is clicked.
      pShape.OnAction = cDesignIconClicked
      pShape.Placement = iPlacement


      ' Hashtable.Add throws on a duplicate key; the GUID in the name keeps the key unique.
      psShapes.Add(pShapeName & "!" & pName, Me)

      ' When any window was hidden, every window of the workbook is hidden again afterwards, not
      ' only the ones that were hidden before.
      If ShapeWasHidden Then
        For lWindows As Integer = 1 To lWorkbook.windows.count
          lWorkbook.windows(lWindows).Visible = False
        Next

      End If

    Catch ex As Exception
      System.Diagnostics.Trace.WriteLine("BExShape.New1: Unable to create Shape: " & ex.Message)
      System.Diagnostics.Trace.WriteLine("BExShape.New1: Unable to create Shape: Filename is " & lFileName)
      Throw ex
    End Try
  End Sub

  Private Const cDesignIconClicked As String = "DesignIconClicked"

  ''' <summary>
  ''' Wraps a shape that already exists and takes its name from the Excel shape. If reading the name
  ''' throws UnauthorizedAccessException or ArgumentException, pShapeName stays Nothing and the key
  ''' becomes "!" &amp; application name.
  ''' </summary>
  Private Sub New(ByVal iShape As Object, ByVal iCommand As String, ByVal iId As String, ByVal iParent As BExExcelItem)
    pShape = iShape
    pCommand = iCommand
    pId = iId
    pWorkbookName = iParent.Application.Workbook.Name
    pName = iParent.Application.Name
    iShape.onAction = cDesignIconClicked


    If Not iParent Is Nothing Then
      AddHandler iParent.Remove, AddressOf RemoveShapes
    End If
    Try
      pShapeName = pShape.Name
    Catch ex As System.UnauthorizedAccessException
      System.Diagnostics.Trace.WriteLine("BExShape.New-01: " & ex.Message)
    Catch exargument As ArgumentException

    End Try

    ' An older wrapper for the same shape is replaced, so wrapping a shape again points the
    ' registry at the newest wrapper.
    If psShapes.Contains(pShapeName & "!" & pName) Then
      psShapes.Remove(pShapeName & "!" & pName)
    End If
    psShapes.Add(pShapeName & "!" & pName, Me)
    pParent = iParent
  End Sub

  ''' <summary>
  ''' iParent must be a BExExcelItem; otherwise CType throws InvalidCastException.
  ''' </summary>
  Public Shared Function CreateShapeFromExistingExcelObject(ByVal iShape As Object, _
                                                            ByVal iCommand As String, _
                                                            ByVal iId As String, _
                                                            ByVal iParent As api.BExItem) As BExShape
    Return New BExShape(iShape, iCommand, iId, CType(iParent, BExExcelItem))

  End Function

  ''' <summary>
  ''' Creates the picture at 0,0 and then applies the flip and position. Callers can catch
  ''' FailedToAddPicture on its own; any other error arrives as "CriticalProgramError" with the
  ''' original as its inner exception.
  ''' </summary>
  Friend Shared Function CreateShapeFromFile(ByVal iCommand As String, _
                                             ByVal iSheet As Object, _
                                             ByVal iFileName As String, _
                                             ByVal iParent As api.BExItem, _
                                             Optional ByVal iUrl As String = "", _
                                             Optional ByVal iScreenTip As String = "", _
                                             Optional ByVal iPrintObject As Boolean = True, _
                                             Optional ByVal iPlacement As BExShapePlacement = BExShapePlacement.Move, _
                                             Optional ByVal iFlip As Boolean = False, _
                                             Optional ByVal iRange As Object = Nothing, _
                                             Optional ByVal iPoint As Object = Nothing) As BExShape
    Dim lPictureGUIDs As ArrayList = Nothing
    Try

      Dim lShape As New BExShape(iCommand, _
                                 iSheet, _
                                 iFileName, _
                                 CType(iParent, BExExcelItem), _
                                 0, 0, iUrl, iScreenTip, iPrintObject, iPlacement)

      If iFlip Then
        lShape.Control.flip(1)
      End If

      ' Hidden columns and rows are shown while the position is read and set, and their original
      ' hidden state is restored afterwards.
      If iRange IsNot Nothing Then
        Dim fpOrigColHidden As Boolean = iRange.Columns.Hidden
        Dim fpOrigRowHidden As Boolean = iRange.Rows.Hidden
        iRange.Columns.Hidden = False
        iRange.Rows.Hidden = False
        ' iPoint gives absolute coordinates. Otherwise the picture sits 2 points inside the
        ' range's top-left corner, so a cell at Left 48, Top 15 places it at 50, 17.
        If Not iPoint Is Nothing Then
          With CType(iPoint, Point)
            lShape.Top = .Y
            lShape.Left = .X
          End With
        Else
          lShape.Top = iRange.Top + 2
          lShape.Left = iRange.Left + 2
        End If
        iRange.Columns.Hidden = fpOrigColHidden
        iRange.Rows.Hidden = fpOrigRowHidden
      End If

      Return lShape

    Catch ex As FailedToAddPicture

      Throw ex
    Catch ex As Exception
      Throw New Exception("CriticalProgramError", ex)
    End Try
  End Function

  ''' <summary>
  ''' Does nothing if no Excel shape is held. The registry key is built from the application passed
  ''' in, which must be the one the shape was registered under.
  ''' </summary>
  Public Sub Delete(ByVal iExcelApplication As BExExcelApplication)
    If Not Me.pShape Is Nothing Then
      Me.pShape.Delete()
      psShapes.Remove(Me.Name & "!" & iExcelApplication.Name)
    End If
  End Sub

#End Region

#Region "Properties"
  Private pWorkbookName As String
  Private pURl As String

  Public WriteOnly Property URL() As String
    Set(ByVal Value As String)
      pURl = Value
    End Set
  End Property

  Private pShape As Object

  Public ReadOnly Property Control() As Object
    Get
      Return pShape
    End Get
  End Property

  ''' <summary>
  ''' The getter returns Nothing when no shape is held, but the setter needs a shape.
  ''' </summary>
  Public Property ControlFormat() As Object
    Get
      If Control Is Nothing Then
        Return Nothing
      Else
        Return Control.ControlFormat
      End If
    End Get
    Set(ByVal Value As Object)
      Control.ControlFormat = Value
    End Set
  End Property

  ''' <summary>
  ''' The setter ignores UnauthorizedAccessException silently, so the height may stay unchanged.
  ''' </summary>
  Public Property Height() As Single
    Get
      Return Control.Height
    End Get
    Set(ByVal Value As Single)
      If Not Me.Control Is Nothing Then
        Try
          Me.Control.Height = Value
        Catch ex As System.UnauthorizedAccessException

        End Try
      End If
    End Set
  End Property

  Private pSymbol As BExSymbol
  Public Property Symbol() As BExSymbol
    Get
      Return Me.pSymbol
    End Get
    Set(ByVal Value As BExSymbol)
      Me.pSymbol = Value
    End Set
  End Property

  Public Property Command() As String
    Get
      Return pCommand
    End Get
    Set(ByVal Value As String)
      pCommand = Value
    End Set
  End Property

  Public ReadOnly Property Id() As String
    Get
      Return pId
    End Get
  End Property

  ''' <summary>
  ''' Returns Nothing when no shape is registered under that name for the application, because the
  ''' Hashtable indexer returns Nothing for a missing key.
  ''' </summary>
  Public Shared ReadOnly Property Item(ByVal iName As String, ByVal iExcelApplication As BExExcelApplication) As BExShape
    Get
      Return CType(psShapes(iName & "!" & iExcelApplication.Name), BExShape)
    End Get
  End Property

  ''' <summary>
  ''' Write-only; a missing control or an UnauthorizedAccessException leaves the position unchanged
  ''' without notice, and Top behaves the same way.
  ''' </summary>
  Public WriteOnly Property Left() As Single
    Set(ByVal Left As Single)
      Try
        If Not Control Is Nothing Then
          Control.Left = Left
        End If
      Catch ex As UnauthorizedAccessException

      End Try
    End Set
  End Property

  Public WriteOnly Property Top() As Single
    Set(ByVal Top As Single)
      Try
        If Not Control Is Nothing Then
          Control.Top = Top
        End If
      Catch exd As UnauthorizedAccessException

      End Try
    End Set
  End Property

  ''' <summary>
  ''' The current value is compared first to avoid a needless COM write; access and COM errors are
  ''' swallowed.
  ''' </summary>
  Public WriteOnly Property Visible() As BExConnect.BExMsoTriState
    Set(ByVal Value As BExConnect.BExMsoTriState)
      Try
        If Not Control Is Nothing Then
          If Not Control.visible = Value Then
            Control.Visible = Value
          End If
        End If
      Catch ex As UnauthorizedAccessException

      Catch exc As Runtime.InteropServices.COMException

      End Try
    End Set
  End Property

  ''' <summary>
  ''' pName holds the application name used in registry keys, while Name returns the Excel shape
  ''' name.
  ''' </summary>
  Private pName As String
  Public ReadOnly Property Name() As String
    Get
      Return pShapeName
    End Get
  End Property
#End Region

#Region "Methods"

  ''' <summary>
  ''' Groups registered shapes by sheet name and then by parent item. For each worksheet it collects
  ''' the distinct control names in use, then deletes prefixed sheet shapes that are not among them.
  ''' </summary>
  Friend Shared Sub DeleteObsoleteShapes(ByVal iWorkbook As Object)

    Dim lItem As dramevel.bi.et.analyzer.api.BExItem
    Dim lShapeCol As ArrayList
    Dim lShape As BExShape
    Dim lShapesInsertedByBExToolsCount As Integer
    Dim lListOfShapesToBeDeleted As ArrayList
    Dim lShapeDict As IDictionary
    Dim lParentHash As New Hashtable
    Dim lShapeCount As Integer
    Dim lExcelSheetName As String

    BExExcelTraceListener.WriteLine("Begin of Shape Dump")

    For Each lShape In psShapes.Values
      Try
        ' For Excel 12 builds below 6406 the sheet name is read one parent level higher.
        If (BExConnect.ExcelVersion = 12 And BExConnect.ExcelApplication.Build < 6406) Then
          lExcelSheetName = lShape.Control.parent.parent.name
        Else
          lExcelSheetName = lShape.Control.parent.name
        End If
        If Not lParentHash.Contains(lExcelSheetName) Then
          lShapeDict = New Hashtable
          lParentHash.Add(lExcelSheetName, lShapeDict)
        End If
        lShapeDict = CType(lParentHash.Item(lExcelSheetName), IDictionary)

        If lShapeDict.Contains(lShape.pParent) = False Then
          lShapeCol = New ArrayList
          lShapeDict.Add(lShape.pParent, lShapeCol)
        End If
        lShapeCol = CType(lShapeDict(lShape.pParent), ArrayList)
        lShapeCol.Add(lShape)
      Catch comex As Runtime.InteropServices.COMException
        System.Diagnostics.Trace.WriteLine("Error with Shape:" & lShape.pName)
        BExExcelTraceListener.WriteExceptionToTrace(comex)
      End Try

    Next

    For Each thisWorksheet As Object In iWorkbook.Worksheets
      lListOfShapesToBeDeleted = New ArrayList
      Dim ExcelShapeKeys As New Hashtable

      System.Diagnostics.Trace.WriteLine("Sheet: " & thisWorksheet.name)
      ' A sheet with no registered shapes gets Nothing here and is skipped, so prefixed shapes on
      ' it are not deleted.
      lShapeDict = CType(lParentHash.Item(thisWorksheet.name), IDictionary)
      If lShapeDict Is Nothing = False Then
        'check for all parents of shapes
        For Each lItem In lShapeDict.Keys
          System.Diagnostics.Trace.WriteLine("Item: " & lItem.Name)
          For Each lbexshape As BExShape In lShapeDict.Item(lItem)
            If Not lbexshape.Control Is Nothing Then

              Try
                ' Counts each control name once; the stored value is never read.
                If ExcelShapeKeys.Contains(lbexshape.Control.Name) = False Then
                  ExcelShapeKeys.Add(lbexshape.Control.Name, "test")
                  lShapeCount += 1
                End If
              Catch excomp As Runtime.InteropServices.COMException
                BExExcelTraceListener.WriteLine("Invalid Shape: " & lbexshape.Name)
              End Try
            Else
              BExExcelTraceListener.WriteLine("Invalid Shape: " & lbexshape.Name)

            End If
          Next
        Next

        System.Diagnostics.Trace.WriteLine("Shapes used by design Items: " & lShapeCount)

        For Each shape As Object In thisWorksheet.shapes
          If CStr(shape.name).StartsWith(cShapePrefix) Or CStr(shape.name).StartsWith("SAPBEXq") Then
            lShapesInsertedByBExToolsCount += 1
            If ExcelShapeKeys.Contains(shape.name) = False Then
              lListOfShapesToBeDeleted.Add(shape.name)
            End If
          End If
        Next

        ' Example: 5 prefixed shapes on the sheet and 3 distinct names in use give 2 unused.
        System.Diagnostics.Trace.WriteLine("Unused Shapes: " & (lShapesInsertedByBExToolsCount - lShapeCount).ToString)

        ' Both counters are declared outside the sheet loop, so they are reset here to keep the
        ' counts per sheet.
        lShapesInsertedByBExToolsCount = 0
        lShapeCount = 0



        'Delete all shapes which are still present in Excel but not used by any item
        For Each ShapePicture As String In lListOfShapesToBeDeleted
          Trace.WriteLine(ShapePicture)
          Try
            thisWorksheet.shapes(ShapePicture).delete()
          Catch comexcep As Runtime.InteropServices.COMException
            BExExcelTraceListener.WriteExceptionToTrace(comexcep)
          End Try
        Next
      End If


    Next
    ' Writes any buffered trace output.
    System.Diagnostics.Trace.Flush()


  End Sub

#End Region

End Class
