Imports DrateVo.Wpf

Public Class CollectionTests

    <Fact>
    Public Sub ViewModelCollectionFollowsTheSourceOrder()
        Dim Source As New ObservableCollection(Of String) From {"a", "b"}
        Dim Collection As New ViewModelCollection(Of String, String)(New ObservableCollectionSource(Of String)(Source))
        Dim Disposed As New List(Of String)
        AddHandler Collection.ItemCreating, Sub(s, e) e.ViewModel = e.Item.ToUpper
        AddHandler Collection.ItemDisposing, Sub(s, e) Disposed.Add(e.ViewModel)
        Collection.SynchronizeWithList(Source)
        Source.Add("c")
        Source.Move(2, 0)
        Source.RemoveAt(1)
        Source(1) = "d"
        Assert.Equal({"C", "D"}, Collection.ViewModels)
        Assert.Equal({"A", "B"}, Disposed)
        Assert.Equal("D", Collection.FindViewModel("d"))
    End Sub

End Class
