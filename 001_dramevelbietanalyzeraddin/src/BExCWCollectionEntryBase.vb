''' <summary>
''' Base for every wizard entry. Derived classes supply the key, and this class adds cloning and
''' a disposing notice.
''' </summary>
<CLSCompliant(False)>
Public MustInherit Class BExCWCollectionEntryBase
    Implements IBExCWCollectionEntry, ICloneable

#Region "Construction/Destruction"

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Removes all handlers of the IsDisposing and KeyChanged events
    ''' </summary>
    Protected Overridable Sub RemoveEventHandlers()
        ' Setting the event backing fields to Nothing drops every subscriber at once.
        IsDisposingEvent = Nothing
        KeyChangedEvent = Nothing
    End Sub

#End Region

#Region "Public IsDisposing Event"
    Public Event IsDisposing As IBExCWCollectionEntry.IsDisposingEventHandler Implements IBExCWCollectionEntry.IsDisposing

    ''' <summary>
    ''' Raises the IsDisposing event.
    ''' </summary>
    Protected Overridable Sub OnIsDisposing(ByVal iEventArgs As System.EventArgs)
        RaiseEvent IsDisposing(Me, iEventArgs)
    End Sub
#End Region

#Region "Public KeyChanged Event"
    Public Event KeyChanged As IBExCWCollectionEntry.KeyChangedEventHandler Implements IBExCWCollectionEntry.KeyChanged

    ''' <summary>
    ''' Implements the method used to raise the KeyChanged event. Classes
    ''' can override this method in derived classes.
    ''' </summary>
    Protected Overridable Sub OnKeyChanged(ByVal iEventArgs As BExCWKeyChangedEventArgs)
        ' classes can override this method to do more work
        RaiseEvent KeyChanged(Me, iEventArgs)
    End Sub
#End Region

#Region "Implementation of IDisposable"
    ''' <summary>
    ''' Raises the <see cref="IBExCWCollectionEntry.IsDisposing">IsDisposing</see> event if disposing is true.
    ''' Derived classes free their fields in an override of this method.
    ''' </summary>
    ''' <param name="disposing">The disposing.</param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The event fires only on an explicit Dispose, and handlers receive this instance
            ' as sender.
            RaiseEvent IsDisposing(Me, New EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Disposes this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put clean up code in Dispose(boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Implementation of ICloneable"
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim returner As BExCWCollectionEntryBase
        ' MemberwiseClone is shallow, so the clone shares collections and selected items with
        ' the original. It also copies the event delegates.
        returner = DirectCast(Me.MemberwiseClone(), BExCWCollectionEntryBase)
        ' Without this, the original's subscribers would also receive IsDisposing and
        ' KeyChanged from the clone.
        returner.RemoveEventHandlers()
        Return returner
    End Function
#End Region

#Region "Implementation of IBExCWCollectionEntry"
    ''' <summary>
    ''' The key is reachable publicly only through IBExCWCollectionEntry.Key, since it is
    ''' protected here.
    ''' </summary>
    Protected MustOverride ReadOnly Property _Key() As String Implements IBExCWCollectionEntry.Key
#End Region

End Class
