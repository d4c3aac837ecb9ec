''' <summary>
''' An <see cref="ObservableCollection(Of T)"/> which also tells of every single item that enters or leaves it.
''' </summary>
Public Class TypedObservableCollection(Of T)
    Inherits ObservableCollection(Of T)

    Public Event ItemAdded As EventHandler(Of ItemEventArgs(Of T))
    Public Event ItemRemoved As EventHandler(Of ItemEventArgs(Of T))
    ''' <summary>
    ''' Raised after every change of the collection, moves included.
    ''' </summary>
    Public Event TypedCollectionChanged As EventHandler

    Protected Overrides Sub InsertItem(Index As Integer, Item As T)
        MyBase.InsertItem(Index, Item)
        ' The event is raised after the base insert, which has already raised CollectionChanged
        ' and TypedCollectionChanged, so handlers see the item in place.
        RaiseEvent ItemAdded(Me, New ItemEventArgs(Of T)(Item))
    End Sub

    Protected Overrides Sub RemoveItem(Index As Integer)
        ' The item is read before removing, because afterwards the index holds another item or
        ' none.
        Dim Item = Me(Index)
        MyBase.RemoveItem(Index)
        RaiseEvent ItemRemoved(Me, New ItemEventArgs(Of T)(Item))
    End Sub

    Protected Overrides Sub SetItem(Index As Integer, Item As T)
        Dim OldItem = Me(Index)
        MyBase.SetItem(Index, Item)
        ' A replacement is told as removal of the old item, then addition of the new one.
        RaiseEvent ItemRemoved(Me, New ItemEventArgs(Of T)(OldItem))
        RaiseEvent ItemAdded(Me, New ItemEventArgs(Of T)(Item))
    End Sub

    Protected Overrides Sub ClearItems()
        ' The items are copied first because the base clear empties the list; handlers then get
        ' one ItemRemoved per former item, in the former order, after the reset notice.
        Dim OldItems = Me.ToList
        MyBase.ClearItems()
        For Each OldItem In OldItems
            RaiseEvent ItemRemoved(Me, New ItemEventArgs(Of T)(OldItem))
        Next
    End Sub

    Protected Overrides Sub OnCollectionChanged(e As Specialized.NotifyCollectionChangedEventArgs)
        MyBase.OnCollectionChanged(e)
        RaiseEvent TypedCollectionChanged(Me, EventArgs.Empty)
    End Sub

End Class
