Option Explicit On
Option Strict On

<CLSCompliant(False)> _
Partial Public Class BExCWCommand
    Inherits BExCWCollectionEntryBase

    ''' <summary>
    ''' Builds a command from its name alone. The new table holds only "CMD" mapped to that name.
    ''' </summary>
    Friend Sub New(ByVal iName As String)
        pName = iName
        pKeyValueNotation = New Hashtable
        pKeyValueNotation.Add("CMD", pName)
    End Sub

    ''' <summary>
    ''' The passed table is kept by reference, not copied, so later changes to it show here. Throws
    ''' when the table is Nothing or has no "CMD" key.
    ''' </summary>
    Public Sub New(ByVal iKeyValueNotation As Hashtable)
        If iKeyValueNotation IsNot Nothing AndAlso iKeyValueNotation.Contains("CMD") Then
            pName = CStr(iKeyValueNotation("CMD"))
            pKeyValueNotation = iKeyValueNotation
        Else
            Throw New Exception("Invalid Command")
        End If
    End Sub

    ''' <summary>
    ''' The key is the name. Setting Name changes the key but leaves the "CMD" entry in
    ''' KeyValueNotation at its earlier value.
    ''' </summary>
    Protected Overrides ReadOnly Property _Key() As String
        Get
            Return pName
        End Get
    End Property

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal Value As String)
            pName = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return pDescription
        End Get
        Set(ByVal Value As String)
            pDescription = Value
        End Set
    End Property

    Public Property HelpText() As String
        Get
            Return pHelpText
        End Get
        Set(ByVal Value As String)
            pHelpText = Value
        End Set
    End Property

    Public ReadOnly Property KeyValueNotation() As Hashtable
        Get
            Return pKeyValueNotation
        End Get
    End Property

End Class

<CLSCompliant(False)> _
Partial Public Class BExCWStep
    Inherits BExCWCollectionEntryBase


#Region "Constructors"

    ''' <summary>
    ''' Step that chooses among meta items. The category comes from the selected item, otherwise
    ''' from the first item in the list. If both are Nothing or the list is empty, it stays at the
    ''' enum default.
    ''' </summary>
    Friend Sub New(ByVal iStepCount As Integer, ByVal iMetaItem As BExCWMetaItem, ByVal iMetaItems As BExCWMetaItems)
        pStepCount = iStepCount
        pSelectedMetaItem = iMetaItem
        pMetaItems = iMetaItems
        If iMetaItem IsNot Nothing Then
            pItemCategory = iMetaItem.ItemCategory
        ElseIf iMetaItems IsNot Nothing AndAlso iMetaItems.Count > 0 Then
            pItemCategory = iMetaItems.Item(0).ItemCategory
        End If
    End Sub

    ''' <summary>
    ''' Step that chooses among item parameters. The category is always ItemParams, whatever the
    ''' arguments are.
    ''' </summary>
    Friend Sub New(ByVal iStepCount As Integer, ByVal iParam As BExCWItemParam, ByVal iParams As BExCWItemParams)
        pStepCount = iStepCount
        pSelectedItemParam = iParam
        pItemParams = iParams
        pItemCategory = CWTItemCategory.ItemParams
    End Sub

#End Region

    ''' <summary>
    ''' The key is the step number as text, for example 3 becomes "3". Changing StepCount therefore
    ''' changes the key.
    ''' </summary>
    Protected Overrides ReadOnly Property _Key() As String
        Get
            Return CStr(pStepCount)
        End Get
    End Property

    Public Property StepCount() As Integer
        Get
            Return pStepCount
        End Get
        Set(ByVal Value As Integer)
            pStepCount = Value
        End Set
    End Property

    Public Property SelectedMetaItem() As BExCWMetaItem
        Get
            Return pSelectedMetaItem
        End Get
        Set(ByVal Value As BExCWMetaItem)
            pSelectedMetaItem = Value
        End Set
    End Property

    Public Property ItemParams() As BExCWItemParams
        Get
            Return pItemParams
        End Get
        Set(ByVal Value As BExCWItemParams)
            pItemParams = Value
        End Set
    End Property

    Public Property SelectedItemParam() As BExCWItemParam
        Get
            Return pSelectedItemParam
        End Get
        Set(ByVal iValue As BExCWItemParam)
            pSelectedItemParam = iValue
        End Set
    End Property

    Public Property MetaItems() As BExCWMetaItems
        Get
            Return pMetaItems
        End Get
        Set(ByVal Value As BExCWMetaItems)
            pMetaItems = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return pDescription
        End Get
        Set(ByVal iValue As String)
            pDescription = iValue
        End Set
    End Property

    Public Property HelpText() As String
        Get
            Return pHelpText
        End Get
        Set(ByVal iValue As String)
            pHelpText = iValue
        End Set
    End Property

    Public Property ParentName() As String
        Get
            Return pParentName
        End Get
        Set(ByVal iValue As String)
            pParentName = iValue
        End Set
    End Property

    Public Property ItemCategory() As CWTItemCategory
        Get
            Return pItemCategory
        End Get
        Set(ByVal Value As CWTItemCategory)
            pItemCategory = Value
        End Set
    End Property

End Class

''' <summary>
''' Common base for command-wizard entries. Subclasses supply the collection key through _Key, and
''' the base provides the dispose and key-change events and cloning.
''' </summary>
<CLSCompliant(False)> _
Public MustInherit Class BExCWCollectionEntryBase
    Implements ICloneable, IBExCWCollectionEntry

    Protected Sub New()
    End Sub

    Protected MustOverride ReadOnly Property _Key() As String

    ''' <summary>
    ''' Setting the event backing fields to Nothing detaches every subscriber at once.
    ''' </summary>
    Protected Overridable Sub RemoveEventHandlers()
        IsDisposingEvent = Nothing
        KeyChangedEvent = Nothing
    End Sub

    Public Event IsDisposing As IBExCWCollectionEntry.IsDisposingEventHandler Implements IBExCWCollectionEntry.IsDisposing

    Protected Overridable Sub OnIsDisposing(ByVal iEventArgs As EventArgs)
        RaiseEvent IsDisposing(Me, iEventArgs)
    End Sub

    Public Event KeyChanged As IBExCWCollectionEntry.KeyChangedEventHandler Implements IBExCWCollectionEntry.KeyChanged

    Protected Overridable Sub OnKeyChanged(ByVal iEventArgs As BExCWKeyChangedEventArgs)
        RaiseEvent KeyChanged(Me, iEventArgs)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Dispose only raises IsDisposing so owners can drop the entry. No resources are released
    ''' here.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If (disposing) Then
            RaiseEvent IsDisposing(Me, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' MemberwiseClone is shallow, so reference fields such as the child collections are shared
    ''' with the original. The event lists are cleared so the copy does not notify the original's
    ''' subscribers.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim lCopy As BExCWCollectionEntryBase = CType(MemberwiseClone(), BExCWCollectionEntryBase)
        lCopy.RemoveEventHandlers()
        Return lCopy
    End Function

End Class

<CLSCompliant(False)> _
Partial Public Class BExCWItemParam
    Inherits BExCWCollectionEntryBase

    ''' <summary>
    ''' Friend constructor, so instances can only be created inside this assembly.
    ''' </summary>
    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Parameters are keyed by name, so two parameters with the same name share a key.
    ''' </summary>
    Protected Overrides ReadOnly Property _Key() As String
        Get
            Return pName
        End Get
    End Property

    Public Property Values() As BExCWParamValues
        Get
            Return pValues
        End Get
        Set(ByVal Value As BExCWParamValues)
            pValues = Value
        End Set
    End Property

    Public Property HasChildren() As Boolean
        Get
            Return pHasChildren
        End Get
        Set(ByVal Value As Boolean)
            pHasChildren = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal Value As String)
            pName = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return pDescription
        End Get
        Set(ByVal iValue As String)
            pDescription = iValue
        End Set
    End Property

    Public Property HelpText() As String
        Get
            Return pHelpText
        End Get
        Set(ByVal iValue As String)
            pHelpText = iValue
        End Set
    End Property

    Public Property ParentName() As String
        Get
            Return pParentName
        End Get
        Set(ByVal iValue As String)
            pParentName = iValue
        End Set
    End Property

    Public Property ParamCategory() As CWTParamCategory
        Get
            Return pParamCategory
        End Get
        Set(ByVal Value As CWTParamCategory)
            pParamCategory = Value
        End Set
    End Property

End Class

<CLSCompliant(False)> _
Partial Public Class BExCWMetaItem
    Inherits BExCWCollectionEntryBase


    Friend Sub New()
    End Sub


    ''' <summary>
    ''' Meta items are keyed by name.
    ''' </summary>
    <CLSCompliant(False)> _
    Protected Overrides ReadOnly Property _Key() As String
        Get
            Return pName
        End Get
    End Property

    Public Property Children() As BExCWMetaItems
        Get
            Return pChildren
        End Get
        Set(ByVal Value As BExCWMetaItems)
            pChildren = Value
        End Set
    End Property

    Public Property HasChildren() As Boolean
        Get
            Return pHasChildren
        End Get
        Set(ByVal Value As Boolean)
            pHasChildren = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal Value As String)
            pName = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return pDescription
        End Get
        Set(ByVal iValue As String)
            pDescription = iValue
        End Set
    End Property

    Public Property HelpText() As String
        Get
            Return pHelpText
        End Get
        Set(ByVal iValue As String)
            pHelpText = iValue
        End Set
    End Property

    Public Property ParentName() As String
        Get
            Return pParentName
        End Get
        Set(ByVal iValue As String)
            pParentName = iValue
        End Set
    End Property

    Public Property ItemCategory() As CWTItemCategory
        Get
            Return pItemCategory
        End Get
        Set(ByVal Value As CWTItemCategory)
            pItemCategory = Value
        End Set
    End Property

    Public Property Parameters() As BExCWItemParams
        Get
            Return pParameters
        End Get
        Set(ByVal Value As BExCWItemParams)
            pParameters = Value
        End Set
    End Property

End Class

<CLSCompliant(False)> _
Partial Public Class BExCWParamValue
    Inherits BExCWCollectionEntryBase

    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Parameter values are keyed by name.
    ''' </summary>
    Protected Overrides ReadOnly Property _Key() As String
        Get
            Return pName
        End Get
    End Property

    Public Property Children() As BExCWMetaItems
        Get
            Return pChildren
        End Get
        Set(ByVal Value As BExCWMetaItems)
            pChildren = Value
        End Set
    End Property

    Public Property HasChildren() As Boolean
        Get
            Return pHasChildren
        End Get
        Set(ByVal Value As Boolean)
            pHasChildren = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal Value As String)
            pName = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return pDescription
        End Get
        Set(ByVal iValue As String)
            pDescription = iValue
        End Set
    End Property

    Public Property HelpText() As String
        Get
            Return pHelpText
        End Get
        Set(ByVal iValue As String)
            pHelpText = iValue
        End Set
    End Property

    Public Property ParentName() As String
        Get
            Return pParentName
        End Get
        Set(ByVal iValue As String)
            pParentName = iValue
        End Set
    End Property

    Public Property ParamCategory() As CWTParamCategory
        Get
            Return pParamCategory
        End Get
        Set(ByVal Value As CWTParamCategory)
            pParamCategory = Value
        End Set
    End Property

End Class
