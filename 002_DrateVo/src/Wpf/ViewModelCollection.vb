Imports System.Collections.Specialized

Namespace Wpf

    ''' <summary>
    ''' The observable list of model items that a <see cref="ViewModelCollection(Of TItem, TViewModel)"/> follows.
    ''' </summary>
    Public Class ObservableCollectionSource(Of T)

        Public ReadOnly Property Collection As ObservableCollection(Of T)

        Public Sub New(NewCollection As ObservableCollection(Of T))
            _Collection = NewCollection
        End Sub

    End Class

    Public Class ViewModelCollectionItemCreatingEventArgs(Of TItem, TViewModel)
        Inherits EventArgs

        Public ReadOnly Property Item As TItem
        ''' <summary>
        ''' The view model for <see cref="Item"/>, set by the handler.
        ''' </summary>
        Public Property ViewModel As TViewModel

        Public Sub New(NewItem As TItem)
            _Item = NewItem
        End Sub

    End Class

    Public Class ViewModelCollectionItemDisposingEventArgs(Of TItem, TViewModel)
        Inherits EventArgs

        Public ReadOnly Property Item As TItem
        Public ReadOnly Property ViewModel As TViewModel

        Public Sub New(NewItem As TItem, NewViewModel As TViewModel)
            _Item = NewItem
            _ViewModel = NewViewModel
        End Sub

    End Class

    ''' <summary>
    ''' Keeps one view model per item of an observable model list, in the list's order. The view models
    ''' are made by the <see cref="ItemCreating"/> handlers; call <see cref="SynchronizeWithList"/> once
    ''' those are attached to fill the collection with the items already present.
    ''' </summary>
    Public Class ViewModelCollection(Of TItem, TViewModel)

        Public Event ItemCreating As EventHandler(Of ViewModelCollectionItemCreatingEventArgs(Of TItem, TViewModel))
        Public Event ItemDisposing As EventHandler(Of ViewModelCollectionItemDisposingEventArgs(Of TItem, TViewModel))
        Public Event ItemsChanged As EventHandler

        ''' <summary>
        ''' The items in the same order as <see cref="Items"/>.
        ''' </summary>
        Private ReadOnly SourceItems As New List(Of TItem)
        Private ReadOnly Items As New ObservableCollection(Of TViewModel)

        Public ReadOnly Property ViewModels As ReadOnlyObservableCollection(Of TViewModel)

        Public Sub New(NewSource As ObservableCollectionSource(Of TItem))
            _ViewModels = New ReadOnlyObservableCollection(Of TViewModel)(Items)
            AddHandler NewSource.Collection.CollectionChanged, AddressOf Source_CollectionChanged
        End Sub

        Public Function FindViewModel(Item As TItem) As TViewModel
            Dim Index = SourceItems.IndexOf(Item)
            If Index = -1 Then Return Nothing
            Return Items(Index)
        End Function

        ''' <summary>
        ''' Makes the view models follow <paramref name="List"/>: keeps those of items still there, creates the missing and disposes the rest.
        ''' </summary>
        Public Sub SynchronizeWithList(List As IList(Of TItem))
            For Index = 0 To List.Count - 1
                Dim Item = List(Index)
                Dim OldIndex = SourceItems.IndexOf(Item, Index)
                If OldIndex > Index Then
                    Move(OldIndex, Index)
                ElseIf OldIndex = -1 Then
                    Insert(Index, Item)
                End If
            Next
            While SourceItems.Count > List.Count
                RemoveAt(SourceItems.Count - 1)
            End While
            RaiseEvent ItemsChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub Source_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            Select Case e.Action
                Case NotifyCollectionChangedAction.Add
                    For Offset = 0 To e.NewItems.Count - 1
                        Insert(e.NewStartingIndex + Offset, DirectCast(e.NewItems(Offset), TItem))
                    Next
                Case NotifyCollectionChangedAction.Remove
                    For Each Item In e.OldItems
                        RemoveAt(e.OldStartingIndex)
                    Next
                Case NotifyCollectionChangedAction.Replace
                    RemoveAt(e.NewStartingIndex)
                    Insert(e.NewStartingIndex, DirectCast(e.NewItems(0), TItem))
                Case NotifyCollectionChangedAction.Move
                    Move(e.OldStartingIndex, e.NewStartingIndex)
                Case NotifyCollectionChangedAction.Reset
                    SynchronizeWithList(DirectCast(sender, IList(Of TItem)))
                    Return
            End Select
            RaiseEvent ItemsChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub Insert(Index As Integer, Item As TItem)
            Dim e As New ViewModelCollectionItemCreatingEventArgs(Of TItem, TViewModel)(Item)
            RaiseEvent ItemCreating(Me, e)
            SourceItems.Insert(Index, Item)
            Items.Insert(Index, e.ViewModel)
        End Sub

        Private Sub Move(OldIndex As Integer, NewIndex As Integer)
            Dim Item = SourceItems(OldIndex)
            SourceItems.RemoveAt(OldIndex)
            SourceItems.Insert(NewIndex, Item)
            Items.Move(OldIndex, NewIndex)
        End Sub

        Private Sub RemoveAt(Index As Integer)
            Dim Item = SourceItems(Index)
            Dim ViewModel = Items(Index)
            SourceItems.RemoveAt(Index)
            Items.RemoveAt(Index)
            RaiseEvent ItemDisposing(Me, New ViewModelCollectionItemDisposingEventArgs(Of TItem, TViewModel)(Item, ViewModel))
        End Sub

    End Class

End Namespace
