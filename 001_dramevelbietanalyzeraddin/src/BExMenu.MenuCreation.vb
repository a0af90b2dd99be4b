' Builds the add-in's top-level popup menu on the first command bar and its design-toolbox
' submenu. Re-running CreateMenu empties and repopulates the menus it holds in pMenu and
' pMenuSubMenuControls instead of adding duplicates. A popup whose reference no longer works is
' recreated. The order of the AddCommandBarButton calls sets the order of the items on screen.
' CreateMenuSubMenuControls must run after pMenu exists, and it ends by recording the submenu's
' default item count and item snapshot.
Option Explicit On

Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.ExceptionHandling
Imports dramevel.bi.et.common.BExCommonStrings
Imports dramevel.bi.et.servicesmanagers.openservice
Imports dramevel.bi.et.common.BExData
Imports dramevel.bi.et.common.BExSharedImageList
Imports dramevel.bi.et.xlsaddin
Imports dramevel.bi.et.common.util
Imports dramevel.bi.et.common.frontend

Partial Friend NotInheritable Class BExMenu

#Region "Members"

#End Region

#Region "Private Helper Functions"

    ''' <summary>
    ''' Builds or rebuilds the main menu and fills it, calling the two submenu builders at fixed
    ''' points so that their popups appear between the buttons around them.
    ''' </summary>
    Private Shared Sub CreateMenu()
        Try
            ' Removes any control on the first command bar whose caption is the
            ' accelerator-prefixed menu text. An exception, such as when no such control exists
            ' yet, is swallowed so that setup continues.
            BExConnect.ExcelApplication.CommandBars(1).Controls("&" & BExAddInTexts.BExAnalyzer).Delete()
        Catch ex As Exception
        End Try

        ' A Nothing reference means no popup has been built in this session, so a new one is
        ' added. Otherwise the existing popup is reused and only its children are cleared.
        If (pMenu Is Nothing) Then

            ' Passing Before as the current control count inserts the popup ahead of the bar's
            ' last control rather than after it.
            pMenu = BExConnect.ExcelApplication.CommandBars(1).Controls.Add( _
                    Type:=BExConnect.BExMsoControlType.msoControlPopup, _
                    Before:=BExConnect.ExcelApplication.CommandBars(1).Controls.Count, _
                    temporary:=False)

            ' The "&" prefix makes the caption's first letter the keyboard accelerator. The Tag
            ' keeps the unprefixed text.
            pMenu.Caption = BExAddInTexts.BExAnalyzer.Insert(0, "&")
            pMenu.Tag = BExAddInTexts.BExAnalyzer

        Else
            ' Any failure while clearing, such as a stale reference after the delete above, falls
            ' through to the Catch block, which builds a fresh popup with the same settings.
            Try
                While pMenu.Controls.Count > 0
                    ' Command bar collections are 1-based, so deleting item 1 until the count
                    ' reaches 0 removes every child.
                    pMenu.Controls(1).Delete()
                End While
            Catch ex As Exception
                pMenu = BExConnect.ExcelApplication.CommandBars(1).Controls.Add( _
                    Type:=BExConnect.BExMsoControlType.msoControlPopup, _
                    Before:=BExConnect.ExcelApplication.CommandBars(1).Controls.Count, _
                    temporary:=False)

                pMenu.Caption = BExAddInTexts.BExAnalyzer.Insert(0, "&")
                pMenu.Tag = BExAddInTexts.BExAnalyzer
            End Try
        End If

        AddCommandBarButton(pMenu.CommandBar, CMD.OpenQuery.ToString, BExAddInTexts.OpenQuery, BExImage.OpenQuery, CMD.OpenQuery.ToString, False, 1)
        AddCommandBarButton(pMenu.CommandBar, CMD.OpenWorkbook.ToString, BExAddInTexts.OpenWorkbook, BExImage.OpenWorkbook, CMD.OpenWorkbook.ToString, False, 1)
        AddCommandBarButton(pMenu.CommandBar, CMD.SaveExistingWorkbook.ToString, BExAddInTexts.SaveWorkbook, BExImage.SaveWorkbook, CMD.SaveExistingWorkbook.ToString, False, 1)
        AddCommandBarButton(pMenu.CommandBar, CMD.SaveNewWorkbook.ToString, BExAddInTexts.SaveWorkbookAs, BExImage.SaveWorkbookAs, CMD.SaveNewWorkbook.ToString, False, 1)
        AddCommandBarButton(pMenu.CommandBar, CMD.RefreshVariables.ToString, BExAddInTexts.ChangeVariableValues, BExImage.ChangeVariables, CMD.RefreshVariables.ToString, False, 1)
        AddCommandBarButton(pMenu.CommandBar, CMD.RefreshSub.ToString, BExAddInTexts.Refresh, BExImage.Refresh, CMD.RefreshSub.ToString, False, 1)
        ' The Tools submenu is placed here, after Refresh and before Global Settings.
        CreateMenuSubMenuTools()
        AddCommandBarButton(pMenu.CommandBar, CMD.GlobalSettings.ToString, BExAddInTexts.GlobalSettings, BExImage.GlobalSettings, CMD.GlobalSettings.ToString, False, 1)
        AddCommandBarButton(pMenu.CommandBar, CMD.ContextMenuForSelectedCell.ToString, BExAddInTexts.ContextMenuforSelectedCell, CMD.ContextMenuForSelectedCell.ToString, True, 1, True)
        AddCommandBarButton(pMenu.CommandBar, CMD.DisplayMessages.ToString, BExAddInTexts.DisplayMessages, CMD.DisplayMessages.ToString, False, 1, True)
        ' The design-toolbox submenu is placed after Display Messages and before the connection
        ' items.
        CreateMenuSubMenuControls()
        AddCommandBarButton(pMenu.CommandBar, CMD.ConnectionDisConnect.ToString, BExAddInTexts.SystemInformation, BExImage.Connection, CMD.ConnectionDisConnect.ToString, True, 1)
        AddCommandBarButton(pMenu.CommandBar, CMD.ConnectionConnect.ToString, BExAddInTexts.Connect, BExImage.Login, CMD.ConnectionConnect.ToString, True, 1)
        AddCommandBarButton(pMenu.CommandBar, CMD.Help.ToString, BExAddInTexts.Help, BExImage.Help, CMD.Help.ToString, False, 1)
        AddCommandBarButton(pMenu.CommandBar, CMD.DisplayAboutInfo.ToString, BExAddInTexts.About, CMD.DisplayAboutInfo.ToString, True, 1, True)

    End Sub

    ''' <summary>
    ''' Builds or refills the design-toolbox submenu inside pMenu. pMenu must already be set,
    ''' because the popup is added to its Controls collection.
    ''' </summary>
    Private Shared Sub CreateMenuSubMenuControls()

        ' This follows the same reuse-or-recreate pattern as the main menu. The popup is appended
        ' with no Before position, so it lands after the controls already added to pMenu.
        If (pMenuSubMenuControls Is Nothing) Then
            pMenuSubMenuControls = pMenu.Controls.Add( _
                     Type:=BExConnect.BExMsoControlType.msoControlPopup, _
                     Temporary:=False)

            pMenuSubMenuControls.Caption = BExAddInTexts.DesignToolbox.Insert(0, "&")
            ' OnAction is set on the popup itself, not on a child button, so opening the submenu
            ' can trigger the ControlsUpdate command.
            pMenuSubMenuControls.OnAction = CMD.ControlsUpdate.ToString
            pMenuSubMenuControls.Tag = BExAddInTexts.DesignToolbox
        Else
            Try
                While pMenuSubMenuControls.Controls.Count > 0
                    ' Again, item 1 is removed repeatedly because the collection re-indexes after
                    ' each delete.
                    pMenuSubMenuControls.Controls(1).Delete()
                End While
            Catch ex As Exception
                pMenuSubMenuControls = pMenu.Controls.Add( _
                     Type:=BExConnect.BExMsoControlType.msoControlPopup, _
                     Temporary:=False)

                pMenuSubMenuControls.Caption = BExAddInTexts.DesignToolbox.Insert(0, "&")
                pMenuSubMenuControls.OnAction = CMD.ControlsUpdate.ToString
                pMenuSubMenuControls.Tag = BExAddInTexts.DesignToolbox
            End Try
        End If

        AddCommandBarButton(pMenuSubMenuControls.CommandBar, CMD.ToggleDesignMode.ToString, BExAddInTexts.DesignMode, BExImage.DesignMode, CMD.ToggleDesignMode.ToString, False, 1)

        AddCommandBarButton(pMenuSubMenuControls.CommandBar, CMD.InsertControlGrid.ToString, BExAddInTexts.InsertAnAnalysisGrid, BExImage.InsertControlGrid, CMD.InsertControlGrid.ToString, True, 1)
        AddCommandBarButton(pMenuSubMenuControls.CommandBar, CMD.InsertControlNavigation.ToString, BExAddInTexts.InsertNavigationPane, BExImage.InsertControlNavigation, CMD.InsertControlNavigation.ToString, False, 1)
        AddCommandBarButton(pMenuSubMenuControls.CommandBar, CMD.InsertControlFilter.ToString, BExAddInTexts.InsertListOfFilters, BExImage.InsertControlFilter, CMD.InsertControlFilter.ToString, False, 1)
        AddCommandBarButton(pMenuSubMenuControls.CommandBar, CMD.InsertControlButton.ToString, BExAddInTexts.InsertButton, BExImage.InsertControlButton, CMD.InsertControlButton.ToString, False, 1)
        AddCommandBarButton(pMenuSubMenuControls.CommandBar, CMD.InsertControlDropdown.ToString, BExAddInTexts.InsertDropDownBox, BExImage.InsertControlDropdown, CMD.InsertControlDropdown.ToString, False, 1)
        AddCommandBarButton(pMenuSubMenuControls.CommandBar, CMD.InsertControlCheckBox.ToString, BExAddInTexts.InsertCheckboxGroup, BExImage.InsertControlCheckBox, CMD.InsertControlCheckBox.ToString, False, 1)
        AddCommandBarButton(pMenuSubMenuControls.CommandBar, CMD.InsertControlRadioButton.ToString, BExAddInTexts.InsertRadioButtonGroup, BExImage.InsertControlRadioButton, CMD.InsertControlRadioButton.ToString, False, 1)
        AddCommandBarButton(pMenuSubMenuControls.CommandBar, CMD.InsertControlConditions.ToString, BExAddInTexts.InsertListOfConditions, BExImage.InsertControlConditions, CMD.InsertControlConditions.ToString, False, 1)
        AddCommandBarButton(pMenuSubMenuControls.CommandBar, CMD.InsertControlExceptions.ToString, BExAddInTexts.InsertListofExceptions, BExImage.InsertControlExceptions, CMD.InsertControlExceptions.ToString, False, 1)
        AddCommandBarButton(pMenuSubMenuControls.CommandBar, CMD.InsertControlText.ToString, BExAddInTexts.InsertText, BExImage.InsertControlText, CMD.InsertControlText.ToString, False, 1)
        AddCommandBarButton(pMenuSubMenuControls.CommandBar, CMD.InsertControlMessages.ToString, BExAddInTexts.InsertMessages, BExImage.ShowMessages, CMD.InsertControlMessages.ToString, False, 1)
        AddCommandBarButton(pMenuSubMenuControls.CommandBar, CMD.WorkbookProperties.ToString, BExAddInTexts.WorkbookSettings, BExImage.GlobalSettings, CMD.WorkbookProperties.ToString, False, 1)

        ' Records how many controls the submenu holds right after its fixed buttons are added. For
        ' example, the count is 13 if each of the 13 calls above adds one control. Any items
        ' appended later can then be told apart from this baseline.
        pMenuSubMenuControlsItemsDefault = pMenuSubMenuControls.Controls.Count
        ' Takes a snapshot of the fixed items through GetCommandBarItems and stores it as the
        ' default.
        pMenuSubMenuControlsCallerItemsFixDefault = GetCommandBarItems(pMenuSubMenuControls.CommandBar, True)
        ' Resets the current fixed-item value to the snapshot just taken, so both fields hold the
        ' same value after each rebuild.
        pMenuSubMenuControlsCallerItemsFix = pMenuSubMenuControlsCallerItemsFixDefault

    End Sub

#End Region

End Class
