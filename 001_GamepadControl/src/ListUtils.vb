Imports System.Windows

''' <summary>
''' Represents a generic, reversing observable item collection.
''' </summary>
''' <typeparam name="TItem">The type of items.</typeparam>
''' <typeparam name="TList">The type of the collection.</typeparam>
Public Class ObservableReverseCollection(Of TItem, TList As {Class, IEnumerable(Of TItem), Specialized.INotifyCollectionChanged})
    Implements IWeakEventListener
    Implements Specialized.INotifyCollectionChanged
    Implements IEnumerable(Of TItem)

    ''' <summary>
    ''' Occurs, to inform the users about changes in the underlying collection
    ''' </summary>
    Public Event CollectionChanged As Specialized.NotifyCollectionChangedEventHandler Implements Specialized.INotifyCollectionChanged.CollectionChanged
    ''' <summary>
    ''' The collection overlay by this class
    ''' </summary>
    Private Source As TList

    ''' <summary>
    ''' Creates a new observable, reversing item collection.
    ''' </summary>
    ''' <param name="NewSource">The collection overlaid by this object.</param>
    Public Sub New(ByVal NewSource As TList)
        Me.Source = NewSource
        ' Subscribed through the weak event manager, so the source holds no strong reference to
        ' this wrapper and it can be collected while the source lives.
        Specialized.CollectionChangedEventManager.AddListener(Source, Me)
    End Sub

    ''' <summary>
    ''' Gets an enumerator that enumerates through the collection in reverse order.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of TItem) Implements IEnumerable(Of TItem).GetEnumerator
        ' Enumerable.Reverse buffers every item before yielding the first, so each enumeration
        ' copies the whole source.
        Return Source.Reverse.GetEnumerator
    End Function
    ''' <summary>
    ''' Gets an enumerator that enumerates through the collection in reverse order.
    ''' </summary>
    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>
    ''' Receives events from the centralized event manager.
    ''' </summary>
    ''' <param name="managerType">The type of the WeakEventManager calling this method.</param>
    ''' <param name="sender">Object that originated the event.</param>
    ''' <param name="e">Event data.</param>
    ''' <returns>true if the listener handled the event; otherwise false.</returns>
    Public Function ReceiveWeakEvent(ByVal managerType As Type, ByVal sender As Object, ByVal e As EventArgs) As Boolean Implements IWeakEventListener.ReceiveWeakEvent
        ' Only CollectionChangedEventManager is registered; any other manager is reported as not
        ' handled.
        Select Case managerType
            Case GetType(Specialized.CollectionChangedEventManager)
                WeakEvent_CollectionChanged(sender, e)
            Case Else
                Return False
        End Select
        Return True
    End Function

    Private Sub WeakEvent_CollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
        ' Ignores events from any collection other than the wrapped one.
        Select Case sender Is Source
            Case True
                Source_CollectionChanged(e)
        End Select
    End Sub

    Private Sub Source_CollectionChanged(ByVal e As Specialized.NotifyCollectionChangedEventArgs)
        ' This always raises Reset, because the source's indices do not hold in reverse order and
        ' bound views must re-enumerate. For example, an item added at index 3 of a three-item
        ' source appears at index 0 here.
        RaiseEvent CollectionChanged(Me, New Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Reset))
    End Sub
End Class
''' <summary>
''' Represents a generic, selecting observable item collection from an ObservableCollection source.
''' </summary>
''' <typeparam name="TInput">The type of items from the source collection.</typeparam>
''' <typeparam name="TOutput">The target type of objects.</typeparam>
''' <typeparam name="TList">The type of the collection/list.</typeparam>
Public Class ObservableSelectorCollection(Of TInput, TList As {Class, IEnumerable(Of TInput), Specialized.INotifyCollectionChanged}, TOutput)
    Implements Specialized.INotifyCollectionChanged
    Implements IEnumerable(Of TOutput)

    ''' <summary>
    ''' Occurs, to inform the users about changes in the underlying collection
    ''' </summary>
    Public Event CollectionChanged As Specialized.NotifyCollectionChangedEventHandler Implements Specialized.INotifyCollectionChanged.CollectionChanged
    ''' <summary>
    ''' The collection overlay by this class
    ''' </summary>
    Private Source As TList
    ''' <summary>
    ''' The selector used to convert existing objects to new ones.
    ''' </summary>
    Private Selector As System.Func(Of TInput, TOutput)

    ''' <summary>
    ''' Creates a new selecting observable item collection.
    ''' </summary>
    ''' <param name="NewSource">The collection overlaid by this object.</param>
    ''' <param name="NewSelector">The selector used to convert existing objects to new ones.</param>
    Public Sub New(ByVal NewSource As TList, ByVal NewSelector As System.Func(Of TInput, TOutput))
        Me.Source = NewSource
        Me.Selector = NewSelector
        ' Unlike ObservableReverseCollection, this is a strong subscription, so the source keeps
        ' this wrapper alive for as long as the source lives.
        AddHandler Source.CollectionChanged, AddressOf Source_CollectionChanged
    End Sub

    ''' <summary>
    ''' Gets an enumerator that enumerates the selected objects.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of TOutput) Implements IEnumerable(Of TOutput).GetEnumerator
        ' The selector runs again on every enumeration, so each pass yields new output objects
        ' unless the selector returns existing ones.
        Return Source.Select(Selector).GetEnumerator
    End Function
    ''' <summary>
    ''' Gets an enumerator that enumerates the selected objects.
    ''' </summary>
    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Private Sub Source_CollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
        ' Raises Reset rather than forwarding e, since e carries input items, not selected
        ' outputs.
        RaiseEvent CollectionChanged(Me, New Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Reset))
    End Sub
End Class
