Imports dramevel.bi.et.BExOpenSaveServices
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.selector
Imports dramevel.bi.et.selector.api

''' <summary>
''' The dialogs the add-in opens through the engine: the open and save dialogs on the backend's object tree
''' (queries, views, InfoProviders, workbooks, planning functions and sequences) and the value help.
''' </summary>
Public Class BExHelpWindows

    ''' <summary>Saves the workbook under the key (empty: a new one) and text, for a role; True when it is saved.</summary>
    Public Delegate Function SaveWorkbookCallback(ByVal cWorkbookId As String, ByVal cWorkbookText As String, ByVal cRole As String) As Boolean

    ''' <summary>Saves the view under the name and text (iOverwrite: it exists and is replaced); True when it is saved.</summary>
    Public Delegate Function SaveViewCallback(ByVal iViewName As String, ByVal iText As String, ByVal iOverwrite As Boolean) As Boolean

    Private Shared Function Open(ByVal iTypes As String, ByVal iTitle As String, Optional ByVal iView As OSFolderView = OSFolderView.eHistory) As OSOpenResult
        If Not CommunicationFactory.Connected Then Return Nothing
        Return New OSServicesProvider().Open(iTypes, iTitle, iView)
    End Function

    ''' <summary>The open dialog for a query (iWithViews: or a query view or InfoProvider); Nothing when cancelled.</summary>
    Public Shared Function OpenQuery(ByVal iWithViews As Boolean) As OSOpenResult
        Return Open(If(iWithViews, "QUERY;VIEW;INFOPROVIDER", "QUERY"), "Open Query")
    End Function

    ''' <summary>The open dialog for a workbook, showing the folder view first (an OSFolderView); Nothing when cancelled.</summary>
    Public Shared Function OpenWorkbook(ByVal iFolderView As Integer) As OSOpenResult
        Return Open("WORKBOOK", "Open Workbook", CType(iFolderView, OSFolderView))
    End Function

    Public Shared ReadOnly Property OpenPlanningFunction As OSOpenResult
        Get
            Return Open("PLANFUNCTION", "Open Planning Function")
        End Get
    End Property

    Public Shared ReadOnly Property OpenPlanningSequence As OSOpenResult
        Get
            Return Open("PLANSEQUENCE", "Open Planning Sequence")
        End Get
    End Property

    ''' <summary>The save dialog for the workbook (iName: its description); iSave saves it. cNewName: the description it was saved under.</summary>
    Public Shared Function SaveWorkbook(ByVal iName As String, ByVal iSave As SaveWorkbookCallback, ByRef cNewName As String) As BExMessages
        Return New OSServicesProvider().Save("WORKBOOK", "Save Workbook", iName, Function(k, t, o, r) iSave(k, t, r), cNewName)
    End Function

    ''' <summary>The save dialog for a query view (iName: its technical name); iSave saves it.</summary>
    Public Shared Sub SaveView(ByVal iName As String, ByVal iSave As SaveViewCallback)
        Call New OSServicesProvider().Save("VIEW", "Save View", iName, Function(k, t, o, r) iSave(k, t, o), Nothing)
    End Sub

    ''' <summary>
    ''' The value help of a characteristic (its dimension, or an InfoObject name): the values (keys) the user picks, one
    ''' (iSingleValue) or several; Nothing when cancelled. iIsStructure and iSessionHandle come with the dimension.
    ''' </summary>
    Public Shared Function ValueHelp(ByVal iObject As Object, ByVal iSingleValue As Boolean, ByVal iIsStructure As Boolean, Optional ByVal iSessionHandle As String = "") As String()
        Dim lContext As ISelContext
        If TypeOf iObject Is BExDimension Then
            lContext = SELContextFactory.GetContext(CType(iObject, BExDimension))
        Else
            lContext = SELContextFactory.GetDefaultContext(SELTCaller.SELCRestSelector, CStr(iObject))
        End If
        lContext.SelectorType = SELTSelectorType.ValueSelection
        lContext.SelectionObject.ValueMultiplicity = If(iSingleValue, SELTMultiplicity.Single, SELTMultiplicity.Multiple)
        lContext.SelectionObject.RangeMultiplicity = SELTMultiplicity.SELRestrictedSingle
        lContext.SelectionObject.AllowExcludeOption = False
        lContext.SelectionObject.IsHierarchyActive = False
        lContext.SelectionObject.SessionHandle = iSessionHandle
        Dim lSelector As New BExSelectorDialog.SelUIDialog With {.SelectorContext = lContext}
        If Not lSelector.ShowSelector Then Return Nothing
        Return lSelector.Selections.Cast(Of ISelFullSelectedValue).Select(Function(v) CStr(v.ValueLowExt)).ToArray
    End Function

End Class
