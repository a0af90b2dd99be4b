' Declares part of a Windows Forms dialog class: the disposal override and the fields for its
' buttons, grid text columns, label, tab control, tab pages and combo box. Each field is declared
' WithEvents, so event handlers in the class can bind to it with Handles clauses. Disposal
' releases the designer's component container only on explicit disposal, then always defers to the
' base form.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Resources
Imports dramevel.tc.webdynpro.progmodel.api
Imports dramevel.bi.et.analyzer.communication
Imports dramevel.fpa.ao.formula
Imports zCAControls = dramevel.bi.et.common.control.zCAControls
Imports dramevel.bi.et.analyzer.common
Imports dramevel.fpa.ao.common.constants
Imports dramevel.bi.et.common.control
Imports System.EventArgs
Imports System.Object


Partial Friend NotInheritable Class BExHWindQueryProperties
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Windows Form Designer
        'Do not modify it using the code editor.
        If disposing Then
            ' components stays Nothing when the form holds no container-tracked components, so
            ' this guard avoids a NullReferenceException.
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        ' Runs whether disposing is True or False, so the base Form still releases its window
        ' handle and child controls.
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' WithEvents fields are Nothing until assigned, and their handlers fire only after assignment.
    ''' </summary>
    Private WithEvents btnTechnicalNames As System.Windows.Forms.Button

    Private WithEvents DataGridTextBoxColumn1 As System.Windows.Forms.DataGridTextBoxColumn
    Private WithEvents DataGridTextBoxColumn2 As System.Windows.Forms.DataGridTextBoxColumn
    Private WithEvents DataGridTextBoxColumn3 As System.Windows.Forms.DataGridTextBoxColumn

    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents lblResultPosition As System.Windows.Forms.Label

    ''' <summary>
    ''' Ten navigation buttons: up and down pairs for columns, rows and slicer, plus moves between
    ''' rows and columns and between slicer and rows.
    ''' </summary>
    Private WithEvents btnNavigationStateMoveDownColumns As System.Windows.Forms.Button
    Private WithEvents btnNavigationStateMoveUpColumns As System.Windows.Forms.Button
    Private WithEvents btnNavigationStateMoveRowToCol As System.Windows.Forms.Button
    Private WithEvents btnNavigationStateMoveColToRow As System.Windows.Forms.Button
    Private WithEvents btnNavigationStateMoveSlicerToRow As System.Windows.Forms.Button
    Private WithEvents btnNavigationStateMoveRowToSlicer As System.Windows.Forms.Button
    Private WithEvents btnNavigationStateMoveDownRows As System.Windows.Forms.Button
    Private WithEvents btnNavigationStateMoveUpRows As System.Windows.Forms.Button
    Private WithEvents btnNavigationStateMoveDownSlicer As System.Windows.Forms.Button
    Private WithEvents btnNavigationStateMoveUpSlicer As System.Windows.Forms.Button

    ''' <summary>
    ''' Neither page order nor layout is set in these declarations.
    ''' </summary>
    Private WithEvents tabDataFormatting As System.Windows.Forms.TabPage
    Private WithEvents tabPresentationOptions As System.Windows.Forms.TabPage
    Private WithEvents tabDisplayOptions As System.Windows.Forms.TabPage
    Private WithEvents tabCtrlProperties As System.Windows.Forms.TabControl
    Private WithEvents tabNavigationState As System.Windows.Forms.TabPage
    Private WithEvents tabProperties As System.Windows.Forms.TabPage

    Private WithEvents drdnDataFormattingUniversalHierarchyRows As System.Windows.Forms.ComboBox

End Class
