Imports DrateVo.Wpf

''' <summary>
''' Each case drives an ObservableCollection and checks which view models the ViewModelCollection
''' creates, keeps and disposes. The ItemCreating handler upper-cases the item, so view models and
''' items can be told apart.
''' </summary>
Public Class CollectionTests

    <Fact>
    Public Sub ViewModelCollectionFollowsTheSourceOrder()
        Dim Source As New ObservableCollection(Of String) From {"a", "b"}
        Dim Collection As New ViewModelCollection(Of String, String)(New ObservableCollectionSource(Of String)(Source))
        Dim Disposed As New List(Of String)
        AddHandler Collection.ItemCreating, Sub(s, e) e.ViewModel = e.Item.ToUpper
        AddHandler Collection.ItemDisposing, Sub(s, e) Disposed.Add(e.ViewModel)
        ' The first synchronization creates A and B. Later changes to Source reach the collection
        ' without another call.
        Collection.SynchronizeWithList(Source)
        ' Source goes a,b,c, then c,a,b after the move, then c,b after RemoveAt disposes A. The
        ' replacement then gives c,d and disposes B. The move disposes nothing.
        Source.Add("c")
        Source.Move(2, 0)
        Source.RemoveAt(1)
        Source(1) = "d"
        Assert.Equal({"C", "D"}, Collection.ViewModels)
        Assert.Equal({"A", "B"}, Disposed)
        ' FindViewModel looks a view model up by its source item.
        Assert.Equal("D", Collection.FindViewModel("d"))
    End Sub

    <Fact>
    Public Sub ViewModelCollectionKeepsViewModelsOfItemsStillThere()
        Dim Source As New ObservableCollection(Of String) From {"a", "b"}
        Dim Collection As New ViewModelCollection(Of String, String)(New ObservableCollectionSource(Of String)(Source))
        Dim Created As New List(Of String), Disposed As New List(Of String)
        AddHandler Collection.ItemCreating, Sub(s, e)
                                                 Created.Add(e.Item)
                                                 e.ViewModel = e.Item.ToUpper
                                             End Sub
        AddHandler Collection.ItemDisposing, Sub(s, e) Disposed.Add(e.ViewModel)
        Collection.SynchronizeWithList(Source)
        ' Synchronizing with a different list keeps B, because "b" is still present. It creates
        ' only X and disposes only A, so Created never sees "b" twice.
        Collection.SynchronizeWithList({"b", "x"})
        Assert.Equal({"B", "X"}, Collection.ViewModels)
        Assert.Equal({"a", "b", "x"}, Created)
        Assert.Equal({"A"}, Disposed)

        Source.Clear()
        Assert.Empty(Collection.ViewModels)
        Assert.Equal({"A", "X", "B"}, Disposed)
        ' An item that has gone returns Nothing rather than throwing.
        Assert.Null(Collection.FindViewModel("b"))
    End Sub

    <Fact>
    Public Sub TypedObservableCollectionTellsOfEveryItem()
        Dim Items As New TypedObservableCollection(Of Integer)
        Dim Log As New List(Of String)
        AddHandler Items.ItemAdded, Sub(s, e) Log.Add("+" & e.Item)
        AddHandler Items.ItemRemoved, Sub(s, e) Log.Add("-" & e.Item)
        Items.Add(1)
        Items.Insert(0, 2)
        Items(1) = 3
        Items.Move(0, 1)
        Items.Remove(2)
        Items.Add(4)
        Items.Clear()
        ' Add(1) and Insert give +1 and +2, leaving [2,1]. Setting index 1 gives -1 then +3, so a
        ' replacement reports the removal first; the list is now [2,3]. Move gives nothing and
        ' leaves [3,2]. Remove(2) gives -2, Add(4) gives +4, and Clear reports -3 and -4 for the
        ' remaining items.
        Assert.Equal({"+1", "+2", "-1", "+3", "-2", "+4", "-3", "-4"}, Log)
    End Sub

End Class
