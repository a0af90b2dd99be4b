''' <summary>
''' An item of an application (a grid, a navigation pane, a button ...): its name, data provider
''' and target data providers, and the lifecycle the application drives. The host's item classes
''' derive from it and are created by name (RENDER_CLASS) through BExItems.
''' </summary>
Public MustInherit Class BExItem

    ''' <summary>The item could not be built (for example its picture could not be added).</summary>
    Public Class CreationFailed
        Inherits Exception

        Public Sub New()
            MyBase.New("The item could not be created")
        End Sub

        Public Sub New(ByVal iMessage As String)
            MyBase.New(iMessage)
        End Sub
    End Class

    ''' <summary>The item's objects are gone: the item is to be deleted.</summary>
    Public Class DeleteMe
        Inherits Exception
    End Class

    Private Shared psHandleCounter As Integer

    Private pApplication As BExApplication
    Private pName As String = ""
    Private pDataProviderName As String = ""
    Private pRenderAssembly As String = ""
    Private pRenderClass As String = ""
    Private ReadOnly pTargetDataProviders As New List(Of String)
    Private ReadOnly pHandle As Integer
    Private pCopyParameters As IDictionary
    Private pDisposed As Boolean

    ''' <summary>Raised when the item goes away, so that its objects let it go.</summary>
    Public Event Remove(ByVal iItem As BExItem)

    Public Sub New()
        psHandleCounter += 1
        pHandle = psHandleCounter
    End Sub

    ''' <summary>Joins a newly made item to its application before Create.</summary>
    Friend Sub Attach(ByVal iApplication As BExApplication)
        pApplication = iApplication
    End Sub

#Region "Properties"
    Public ReadOnly Property Application() As BExApplication
        Get
            Return pApplication
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return pName
        End Get
    End Property

    Public ReadOnly Property Handle() As Object
        Get
            Return pHandle
        End Get
    End Property

    ''' <summary>The data provider the item shows, or Nothing.</summary>
    Public ReadOnly Property DataProvider() As BExDataProvider
        Get
            If pApplication Is Nothing OrElse pDataProviderName = "" Then Return Nothing
            Return pApplication.DataProviders.Item(pDataProviderName)
        End Get
    End Property

    ''' <summary>The data providers the item's commands act on (filters of a dropdown box ...).</summary>
    Public ReadOnly Property TargetDataProviders() As IList
        Get
            Dim lResult As New ArrayList
            For Each lName As String In pTargetDataProviders
                Dim lDataProvider As BExDataProvider = pApplication.DataProviders.Item(lName)
                If lDataProvider IsNot Nothing Then lResult.Add(lDataProvider)
            Next
            Return lResult
        End Get
    End Property

    ''' <summary>The target data provider of that name, or Nothing.</summary>
    Public Function TargetDataProvider(ByVal iName As String) As Object
        If Not pTargetDataProviders.Exists(Function(n) String.Equals(n, iName, StringComparison.OrdinalIgnoreCase)) Then Return Nothing
        Return pApplication.DataProviders.Item(iName)
    End Function

    Public Sub SetTargetDataProvider(ByVal iDataProvider As BExDataProvider)
        If iDataProvider IsNot Nothing AndAlso TargetDataProvider(iDataProvider.Name) Is Nothing Then pTargetDataProviders.Add(iDataProvider.Name)
    End Sub

    ''' <summary>The item's design: its name and attributes.</summary>
    Public ReadOnly Property Serialize() As BExDeSer_Item
        Get
            Dim lItem As BExDeSer_Item
            lItem.Name = pName
            lItem.Properties = GetAttributes()
            Return lItem
        End Get
    End Property
#End Region

#Region "Lifecycle"
    ''' <summary>
    ''' Builds the item from its parameter: its name (ITEM_NAME) and class (RENDER_ASSEMBLY,
    ''' RENDER_CLASS); the host's item then sets its attributes from it.
    ''' </summary>
    Protected Friend Overridable Sub Create(ByVal iParameter As BExParameter)
        pName = iParameter.Item("ITEM_NAME")
        pRenderAssembly = iParameter.Item("RENDER_ASSEMBLY")
        pRenderClass = iParameter.Item("RENDER_CLASS")
    End Sub

    ''' <summary>
    ''' Takes over the attributes the base keeps: DATA_PROVIDER and the TARGET_DATA_PROVIDER list
    ''' (when the parameter names them).
    ''' </summary>
    Protected Friend Overridable Sub SetAttributes(ByVal iParameter As BExParameter)
        If iParameter.Exist("DATA_PROVIDER") Then SetDataProvider(iParameter.Item("DATA_PROVIDER"))
        If iParameter.Exist("TARGET_DATA_PROVIDER") Then
            pTargetDataProviders.Clear()
            For Each lName As String In iParameter.ItemList("TARGET_DATA_PROVIDER").Values
                If lName <> "" Then pTargetDataProviders.Add(lName)
            Next
        End If
    End Sub

    ''' <summary>The attributes the base keeps; the host's item adds its own.</summary>
    Protected Friend Overridable Function GetAttributes() As BExDeSer_ItemProp()
        Dim lList As New List(Of BExDeSer_ItemProp)
        lList.Add(New BExDeSer_ItemProp("ITEM_NAME", 0, pName))
        lList.Add(New BExDeSer_ItemProp("RENDER_ASSEMBLY", 0, pRenderAssembly))
        lList.Add(New BExDeSer_ItemProp("RENDER_CLASS", 0, pRenderClass))
        lList.Add(New BExDeSer_ItemProp("DATA_PROVIDER", 0, pDataProviderName))
        For lIndex As Integer = 0 To pTargetDataProviders.Count - 1
            lList.Add(New BExDeSer_ItemProp("TARGET_DATA_PROVIDER", lIndex + 1, pTargetDataProviders(lIndex)))
        Next
        Return lList.ToArray
    End Function

    Protected Friend Overridable Sub SetDataProvider(ByVal iDataProvider As String)
        pDataProviderName = If(iDataProvider, "")
    End Sub

    ''' <summary>Shows the item's properties; its OK sends SET_PROPERTIES to Application.Process.</summary>
    Public MustOverride Sub PropertiesDialog(Optional ByVal iForceShow As Boolean = False)

    ''' <summary>
    ''' Makes a copy of the item named iTargetItemName: its attributes, with the entries of
    ''' iParameters (attribute name to value, such as SHEET and DATA_PROVIDER) put in.
    ''' </summary>
    Protected Friend Overridable Function Copy(ByVal iTargetItemName As String, ByVal iParameters As IDictionary) As BExItem
        Dim lAttributes() As BExDeSer_ItemProp = GetAttributes()
        pCopyParameters = New Hashtable(If(iParameters, New Hashtable))
        pCopyParameters("ITEM_NAME") = iTargetItemName
        Try
            Copy(lAttributes)
        Finally
            pCopyParameters = Nothing
        End Try
        Dim lItem As BExDeSer_Item
        lItem.Name = iTargetItemName
        lItem.Properties = lAttributes
        Return pApplication.Items.Create(BExDeSer_Item.ToParameter(lItem))
    End Function

    ''' <summary>Puts the copy's values into the attributes; the host's item may adjust more.</summary>
    Protected Friend Overridable Sub Copy(ByRef ctAttr As BExDeSer_ItemProp())
        For lIndex As Integer = 0 To ctAttr.Length - 1
            If pCopyParameters.Contains(ctAttr(lIndex).Name) Then ctAttr(lIndex).Value = CStr(pCopyParameters(ctAttr(lIndex).Name))
        Next
    End Sub

    ''' <summary>Removes the item's objects from the document; the application then disposes it.</summary>
    Protected Friend Overridable Sub OnDelete()
    End Sub

    Protected Friend Overridable Sub OnDispose()
    End Sub

    ''' <summary>Releases the item and takes it out of its application.</summary>
    Public Sub Dispose()
        If pDisposed Then Return
        pDisposed = True
        OnDispose()
        If pApplication IsNot Nothing Then pApplication.Items.Remove(Me)
    End Sub

    Public Sub RaiseRemove()
        RaiseEvent Remove(Me)
    End Sub
#End Region

#Region "Render"
    ''' <summary>New lines are to be added to the item's data provider; an item that cannot take them clears cOk.</summary>
    Protected Friend Overridable Sub OnNewLines(ByRef cOk As Boolean, ByVal iParameter As BExParameter)
    End Sub

    ''' <summary>Adds the item's attributes to iParameter when it shows iDataProvider.</summary>
    Protected Friend Overridable Sub OnCollectProperties(ByRef iParameter As BExParameter, ByVal iDataProvider As BExDataProvider)
        If iDataProvider Is Nothing OrElse Not String.Equals(iDataProvider.Name, pDataProviderName, StringComparison.OrdinalIgnoreCase) Then Return
        For Each lAttribute As BExDeSer_ItemProp In GetAttributes()
            If Not iParameter.Exist(lAttribute.Name) Then iParameter.Add(lAttribute.Name, lAttribute.Index, lAttribute.Value)
        Next
    End Sub

    ''' <summary>The item's data provider has a new result set.</summary>
    Protected Friend Overridable Sub OnNewResultSet()
    End Sub

    Protected Friend Overridable Sub OnRender(Optional ByVal iForceRendering As Boolean = False)
    End Sub

    Protected Friend Overridable Sub OnRenderClearOldRange()
    End Sub

    ''' <summary>Another item (or this one) has been drawn.</summary>
    Protected Friend Overridable Sub OnRendered(ByVal iItem As BExItem)
    End Sub

    ''' <summary>Tells every item of the application that this one has been drawn.</summary>
    Public Sub RaiseRendered()
        For Each lItem As BExItem In pApplication.Items.ToArray
            lItem.OnRendered(Me)
        Next
    End Sub

    ''' <summary>Draws the item again (a scrolling clip area: it has cleared the item's range and runs the host's steps around the render).</summary>
    Public Sub Render()
        OnRender(True)
        RaiseRendered()
    End Sub

    ''' <summary>
    ''' Asks every item of the data provider whether new lines may be added (OnNewLines) and, when
    ''' all agree, has planning add them.
    ''' </summary>
    Public Sub ProcessNewLine()
        Dim lParameter As New BExParameter
        lParameter.Add("CMD", "NEW_LINES")
        lParameter.Add("DATA_PROVIDER", pDataProviderName)
        Dim lOk As Boolean = True
        For Each lItem As BExItem In pApplication.Items.ToArray
            If String.Equals(lItem.pDataProviderName, pDataProviderName, StringComparison.OrdinalIgnoreCase) Then lItem.OnNewLines(lOk, lParameter)
        Next
        If lOk Then pApplication.Process(lParameter)
    End Sub
#End Region

End Class
