' Refreshes the add-in's Excel command bars (two toolbars, the main menu and its two submenus) so
' that each plain button reflects design mode, by walking the controls and passing each button to
' UpdateCommandBarButton. UpdateMenu finds the menu and stores the submenu handles in shared
' fields before it calls the submenu updaters, which work on those fields. The design-toolbox
' submenu is rebuilt from the active workbook's items, and pControlItems maps each added button's
' position to its item name. Option Strict Off lets the late-bound COM objects be used through
' Object.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api.BExTraceFacadeApi
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.customer.api
Imports dramevel.bi.et.analyzer.definition.api
Imports dramevel.bi.et.analyzer.user.api

Partial Friend NotInheritable Class BExMenu

  ''' <summary>
  ''' Sets the enabled state on every button in any command bar that carries the same tag as
  ''' iObject, so copies of one command stay in step; the early return covers FindControls finding
  ''' no match.
  ''' </summary>
  Private Shared Sub EnableMenuBarItem(ByVal iObject As Object, ByVal iValue As Boolean)
    Dim myButtons As Object
    myButtons = BExConnect.ExcelApplication.CommandBars.FindControls(Type:=BExConnect.BExMsoControlType.msoControlButton, Tag:=iObject.Tag)
    If (myButtons Is Nothing) Then
      Return
    End If

    For Each MyButton As Object In myButtons
      MyButton.Enabled = iValue
    Next
  End Sub

  ''' <summary>
  ''' Same tag-based search as EnableMenuBarItem, but it sets visibility instead of enabled state.
  ''' </summary>
  Private Shared Sub VisibleMenuBarItem(ByVal iObject As Object, ByVal iValue As Boolean)
    Dim myButtons As Object
    myButtons = BExConnect.ExcelApplication.CommandBars.FindControls(Type:=BExConnect.BExMsoControlType.msoControlButton, Tag:=iObject.Tag)
    If (myButtons Is Nothing) Then
      Return
    End If

    For Each MyButton As Object In myButtons
      MyButton.Visible = iValue
    Next
  End Sub

  Private Shared Sub UpdateToolbar(ByVal iDesignMode As Boolean)
    UpdateToolbarControls(iDesignMode)
    UpdateToolbarNavigation(iDesignMode)
  End Sub

  Private Shared Sub UpdateToolbarControls(ByVal iDesignMode As Boolean)
    Dim myToolbar As Object = ToolbarControls
    If (myToolbar Is Nothing) Then
      Return
    End If

    Dim lcount As Integer
    lcount = myToolbar.Controls.Count
    ' Office control collections are 1-based, so the loop runs from 1 to Count; popups and other
    ' non-button controls are left alone.
    For i As Integer = 1 To lcount
      Dim actChildren = myToolbar.Controls(i)
      If (actChildren.Type = BExConnect.BExMsoControlType.msoControlButton) Then
        UpdateCommandBarButton(actChildren, iDesignMode)
      End If
    Next
  End Sub

  Private Shared Sub UpdateToolbarNavigation(ByVal iDesignMode As Boolean)
    Dim myToolbar As Object = ToolbarNavigation
    If (myToolbar Is Nothing) Then
      Return
    End If

    Dim lcount As Integer
    lcount = myToolbar.Controls.Count
    For i As Integer = 1 To lcount
      Dim actChildren = myToolbar.Controls(i)
      If (actChildren.Type = BExConnect.BExMsoControlType.msoControlButton) Then
        UpdateCommandBarButton(actChildren, iDesignMode)
      End If
    Next
  End Sub

  Private Shared Sub UpdateMenu(ByVal iDesignMode As Boolean)
    Dim myBExToolbar As Object = Nothing

    Try
      ' On Excel 15 and later the menu is located by its tag and stored in pMenu, and the same
      ' pass picks up the two submenus by their tags.
      If (BExConnect.ExcelApplication.Version >= 15) Then
        myBExToolbar = BExConnect.ExcelApplication.CommandBars.FindControl(Tag:=BExAddInTexts.BExAnalyzer)

        If (myBExToolbar IsNot Nothing) Then
          pMenu = myBExToolbar
          For Each MyMenuItem As Object In myBExToolbar.Controls
            If (MyMenuItem.Type = BExConnect.BExMsoControlType.msoControlButton) Then
              UpdateCommandBarButton(MyMenuItem, iDesignMode)
            ElseIf (MyMenuItem.Tag = BExAddInTexts.DesignToolbox) Then
              pMenuSubMenuControls = MyMenuItem
            ElseIf (MyMenuItem.Tag = BExAddInTexts.Tools) Then
              pMenuSubMenuTools = MyMenuItem
            End If
          Next
        End If
      End If

      ' When no tagged menu was found, the existing pMenu is given an "&"-prefixed caption and its
      ' tag, so a later tag search can locate it; the submenu fields keep their earlier values.
      If (myBExToolbar Is Nothing) Then
        pMenu.Caption = BExAddInTexts.BExAnalyzer.Insert(0, "&")
        pMenu.Tag = BExAddInTexts.BExAnalyzer

        Dim myMenuCount As Integer
        myMenuCount = pMenu.Controls.Count
        For i As Integer = 1 To myMenuCount
          Dim actChildren = pMenu.Controls(i)
          If (actChildren.Type = BExConnect.BExMsoControlType.msoControlButton) Then
            UpdateCommandBarButton(actChildren, iDesignMode)
          End If
        Next
      End If

      UpdateMenuSubMenuControls(iDesignMode)
      UpdateMenuSubMenuTools(iDesignMode)
    Catch ex As AccessViolationException
      GC.Collect()
      GC.WaitForPendingFinalizers()
    End Try

  End Sub

  Private Shared Sub UpdateMenuSubMenuControls(ByVal iDesignMode As Boolean)
    Dim myDeletedItems As New ArrayList

    Try
      pMenuSubMenuControls.Caption = BExAddInTexts.DesignToolbox.Insert(0, "&")

      Dim itemsCount As Integer
      ' Entries after the first pMenuSubMenuControlsItemsDefault are workbook-specific and are
      ' removed by deleting repeatedly at one index while the rest shift down. If Delete throws,
      ' the entry's tag is recorded and the index moves past it. Example: default 3 and Count 6
      ' gives three attempts at index 4; if the second fails, the third targets index 5.
      itemsCount = pMenuSubMenuControlsItemsDefault + 1

      For i As Integer = itemsCount To pMenuSubMenuControls.Controls.Count
        Try
          pMenuSubMenuControls.Controls(itemsCount).Delete()
        Catch ex As COMException
          myDeletedItems.Add(pMenuSubMenuControls.Controls(itemsCount).Tag)
          itemsCount += 1
        End Try
      Next

      ' Resets the counter before the item loop adds to it.
      pMenuSubMenuControlsCallerItemsFix = pMenuSubMenuControlsCallerItemsFixDefault

      Dim myControlCount As Integer
      myControlCount = pMenuSubMenuControls.Controls.Count
      For i As Integer = 1 To myControlCount
        Dim actChildren = pMenuSubMenuControls.Controls(i)
        If (actChildren.Type = BExConnect.BExMsoControlType.msoControlButton) Then
          UpdateCommandBarButton(actChildren, iDesignMode)
        End If
      Next

      ' With no active workbook or BEx workbook, the submenu keeps only its fixed entries.
      If (BExConnect.ActiveWorkbookName = "") Then
        Exit Sub
      End If

      Dim myBExWorkbook As BExExcelApplication
      myBExWorkbook = BExConnect.BExWorkbook

      If (myBExWorkbook Is Nothing) Then
        Exit Sub
      End If

      'pControlItems now to be assigned as new otherwise the menu items are not touched again
      pControlItems = New Hashtable

      Dim myCount As Integer = 0
      Dim myFirst As Boolean = True
      ' Items whose button could not be deleted are not added again, so keys in pControlItems
      ' count only the buttons that were added. The counter is raised once, for the first item
      ' enumerated, even if that item was skipped.
      For Each myItem As BExItem In myBExWorkbook.Items
        If (Not myDeletedItems.Contains(myItem.Name)) Then
          myCount += 1

          AddCommandBarButton(pMenuSubMenuControls.CommandBar, myItem.Name, myItem.Name, CMD.ProcessPropertiesDialogOfControlItem.ToString, myFirst, 1, iDesignMode)
          pControlItems.Add(myCount, myItem.Name)
        End If

        If (myFirst) Then
          pMenuSubMenuControlsCallerItemsFix += 1
        End If
        myFirst = False
      Next
    Catch ex As AccessViolationException
      Trace.WriteLine("UpdateMenuSubMenuControls" + ex.Message)
    End Try
  End Sub

  Private Shared Sub UpdateMenuSubMenuTools(ByVal iDesignMode As Boolean)
    Try
      pMenuSubMenuTools.Caption = BExAddInTexts.Tools.Insert(0, "&")

      Dim myControlCount As Integer
      myControlCount = pMenuSubMenuTools.Controls.Count
      For i As Integer = 1 To myControlCount
        Dim actChildren = pMenuSubMenuTools.Controls(i)
        If (actChildren.Type = BExConnect.BExMsoControlType.msoControlButton) Then
          UpdateCommandBarButton(actChildren, iDesignMode)
        End If
      Next
    Catch ex As AccessViolationException
    End Try
  End Sub

  ''' <summary>
  ''' Refreshes only the first menu button tagged DisplayMessages, passing the current DesignMode,
  ''' and then stops.
  ''' </summary>
  Public Shared Sub UpdateMenuControlDisplayMessages()
    Dim myEnable As Boolean

    myEnable = DesignMode

    For Each lMenuItem As Object In pMenu.Controls
      If (lMenuItem.Tag = CMD.DisplayMessages.ToString) Then
        UpdateCommandBarButton(lMenuItem, myEnable)
        Exit Sub
      End If
    Next
  End Sub

End Class
