' Wraps a MultiAction for a window that shows its sub-actions in four direction lists (up, down,
' left, right) and marks one of them as selected. SetData stores the action and builds one
' view-model collection per direction list. The ItemCreating handlers of those collections wrap
' each sub-action in a MultiActionSubActionViewModel. The selection is held as a direction plus an
' index, and setting either one runs UpdateSelection, which walks ActionsByDirection and sets
' IsSelected so that at most one item across all four lists is true. UpdateSelection reads all
' four collections, so SetData must run before the selection is changed.
Imports GamepadControl.KeyBinding.Actions

Namespace Views.MultiActionSelectorWindow
    Public Class MultiActionSelectorWindowViewModel
        Inherits DrateVo.Wpf.ViewModelBase

        Public Sub New()
            MyBase.New(True)
            ' In the designer the window gets sample data with the first Up item selected, so the
            ' layout can be previewed with a highlighted entry.
            If DrateVo.Wpf.ViewModelBase.IsInDesignMode Then
                SetData(DebugData.DebugMultiAction)
                Me.CurrentSelectionDirection = KeyBinding.Actions.Direction.Up
                Me.CurrentSelectionIndex = 0
                Me.UpActions.ViewModels(0).IsSelected = True
            End If
        End Sub

#Region "Data"
        ''' <summary>
        ''' The private setter means only SetData assigns this, and the rest of the class reads the
        ''' direction lists from it.
        ''' </summary>
        Private _Action As KeyBinding.Actions.Button.MultiAction = Nothing
        Public Property Action As KeyBinding.Actions.Button.MultiAction
            Get
                Return _Action
            End Get
            Private Set(ByVal value As KeyBinding.Actions.Button.MultiAction)
                Me.ExtendedChangeIfDifferent(_Action, value, NameOf(Action))
            End Set
        End Property

        ''' <summary>
        ''' Replaces all four direction collections, so earlier view models and their IsSelected
        ''' flags are no longer held by these properties. UpdateSelection is not called here, so the
        ''' new items start unselected even when a selection index is already set.
        ''' </summary>
        Public Sub SetData(ByVal NewAction As KeyBinding.Actions.Button.MultiAction)
            Action = NewAction

            ' Assigning through the property first stores the collection in the WithEvents field,
            ' so the ItemCreating handler is attached before SynchronizeWithList runs against the
            ' same Up list that backs the source. The other three directions repeat this pattern.
            Me.UpActions = New DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)(New DrateVo.Wpf.ObservableCollectionSource(Of KeyBinding.Actions.Button.MultiActionSubAction)(Action.UpActions))
            Me.UpActions.SynchronizeWithList(Action.UpActions)

            Me.DownActions = New DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)(New DrateVo.Wpf.ObservableCollectionSource(Of KeyBinding.Actions.Button.MultiActionSubAction)(Action.DownActions))
            Me.DownActions.SynchronizeWithList(Action.DownActions)

            Me.LeftActions = New DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)(New DrateVo.Wpf.ObservableCollectionSource(Of KeyBinding.Actions.Button.MultiActionSubAction)(Action.LeftActions))
            Me.LeftActions.SynchronizeWithList(Action.LeftActions)

            Me.RightActions = New DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)(New DrateVo.Wpf.ObservableCollectionSource(Of KeyBinding.Actions.Button.MultiActionSubAction)(Action.RightActions))
            Me.RightActions.SynchronizeWithList(Action.RightActions)
        End Sub

        ''' <summary>
        ''' Each of the four direction flags is computed only from the two properties named in the
        ''' attribute. For example, direction Up with index -1 gives False here, because -1 means no
        ''' selection. Direction Up with index 3 gives True even if the Up list has fewer than four
        ''' items, since the list count is not checked.
        ''' </summary>
        <DrateVo.Wpf.Dependency("CurrentSelectionIndex", "CurrentSelectionDirection")>
        Public ReadOnly Property CurrentSelectionDirectionIsUp As Boolean
            Get
                If Me.CurrentSelectionIndex = -1 OrElse Me.CurrentSelectionDirection <> Direction.Up Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        <DrateVo.Wpf.Dependency("CurrentSelectionIndex", "CurrentSelectionDirection")>
        Public ReadOnly Property CurrentSelectionDirectionIsDown As Boolean
            Get
                If Me.CurrentSelectionIndex = -1 OrElse Me.CurrentSelectionDirection <> Direction.Down Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        <DrateVo.Wpf.Dependency("CurrentSelectionIndex", "CurrentSelectionDirection")>
        Public ReadOnly Property CurrentSelectionDirectionIsLeft As Boolean
            Get
                If Me.CurrentSelectionIndex = -1 OrElse Me.CurrentSelectionDirection <> Direction.Left Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        <DrateVo.Wpf.Dependency("CurrentSelectionIndex", "CurrentSelectionDirection")>
        Public ReadOnly Property CurrentSelectionDirectionIsRight As Boolean
            Get
                If Me.CurrentSelectionIndex = -1 OrElse Me.CurrentSelectionDirection <> Direction.Right Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        ''' <summary>
        ''' -1 marks "nothing selected"; any other value is read as a position within the list for
        ''' CurrentSelectionDirection.
        ''' </summary>
        Private _CurrentSelectionIndex As Integer = -1
        Public Property CurrentSelectionIndex As Integer
            Get
                Return _CurrentSelectionIndex
            End Get
            Set(ByVal value As Integer)
                ' UpdateSelection runs only when the value actually changed, so setting the same
                ' index again leaves the IsSelected flags untouched.
                If Me.ExtendedChangeIfDifferent(Of Integer)(_CurrentSelectionIndex, value, NameOf(CurrentSelectionIndex)) Then
                    UpdateSelection()
                End If
            End Set
        End Property

        ''' <summary>
        ''' With no initializer the direction starts at the enum's default value, which has no
        ''' effect on IsSelected while the index is -1.
        ''' </summary>
        Private _CurrentSelectionDirection As KeyBinding.Actions.Direction
        Public Property CurrentSelectionDirection As KeyBinding.Actions.Direction
            Get
                Return _CurrentSelectionDirection
            End Get
            Set(ByVal value As KeyBinding.Actions.Direction)
                If Me.ExtendedChangeIfDifferent(Of KeyBinding.Actions.Direction)(_CurrentSelectionDirection, value, NameOf(CurrentSelectionDirection)) Then
                    UpdateSelection()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Recomputes every IsSelected flag from the two selection properties. For example,
        ''' direction Left with index 2 and a Left list of four items gives False, False, True,
        ''' False, and every item in the Up, Down and Right lists is set to False. An index past the
        ''' end of the list, or a negative index other than -1, matches no position, so nothing ends
        ''' up selected.
        ''' </summary>
        Private Sub UpdateSelection()
            Dim CurrentIndex As Integer
            For Each pair In ActionsByDirection()
                If Me.CurrentSelectionIndex = -1 OrElse pair.Key <> Me.CurrentSelectionDirection Then
                    For Each i In pair.Value
                        i.IsSelected = False
                    Next
                Else
                    ' The counter restarts at 0 because the index is a position within this
                    ' direction's list only.
                    CurrentIndex = 0
                    For Each i In pair.Value
                        i.IsSelected = CurrentIndex = Me.CurrentSelectionIndex
                        CurrentIndex += 1
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds a new dictionary on every call.
        ''' </summary>
        Public Function ActionsByDirection() As Dictionary(Of KeyBinding.Actions.Direction, IList(Of MultiActionSubActionViewModel))
            ' Each value is the ViewModels list of the matching collection property, so all four
            ' properties must be set, which holds once SetData has run.
            Dim Result As New Dictionary(Of KeyBinding.Actions.Direction, IList(Of MultiActionSubActionViewModel))
            Result.Add(KeyBinding.Actions.Direction.Up, Me.UpActions.ViewModels)
            Result.Add(KeyBinding.Actions.Direction.Down, Me.DownActions.ViewModels)
            Result.Add(KeyBinding.Actions.Direction.Left, Me.LeftActions.ViewModels)
            Result.Add(KeyBinding.Actions.Direction.Right, Me.RightActions.ViewModels)
            Return Result
        End Function
#End Region

#Region "Subactions by direction"
        ''' <summary>
        ''' The setter passes the old and new collection to OnExtendedPropertyChanged only when the
        ''' value changes. Down, Left and Right follow the same pattern.
        ''' </summary>
        Public Property UpActions As DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)
            Get
                Return _UpActions
            End Get
            Set(ByVal value As DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel))
                Dim OldValue = _UpActions
                ' Because _UpActions is a WithEvents field, the value written back by
                ' ChangeIfDifferent goes through VB's event wiring, so the handlers below move
                ' from the old collection to the new one.
                If DrateVo.Wpf.NotifyPropertyChanged.ChangeIfDifferent(_UpActions, value) Then Me.OnExtendedPropertyChanged(NameOf(UpActions), OldValue, value)
            End Set
        End Property
        Private WithEvents _UpActions As DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)
        Private Sub UpActions_ItemCreating(ByVal sender As Object, ByVal e As DrateVo.Wpf.ViewModelCollectionItemCreatingEventArgs(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)) Handles _UpActions.ItemCreating
            ' Each Up sub-action gets its own MultiActionSubActionViewModel, which starts with
            ' IsSelected False until UpdateSelection sets it.
            e.ViewModel = New MultiActionSubActionViewModel(e.Item)
        End Sub
        Private Sub UpActions_ItemDisposing(ByVal sender As Object, ByVal e As DrateVo.Wpf.ViewModelCollectionItemDisposingEventArgs(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)) Handles _UpActions.ItemDisposing
        End Sub

        Public Property DownActions As DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)
            Get
                Return _DownActions
            End Get
            Set(ByVal value As DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel))
                Dim OldValue = _DownActions
                If DrateVo.Wpf.NotifyPropertyChanged.ChangeIfDifferent(_DownActions, value) Then Me.OnExtendedPropertyChanged(NameOf(DownActions), OldValue, value)
            End Set
        End Property
        Private WithEvents _DownActions As DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)
        Private Sub DownActions_ItemCreating(ByVal sender As Object, ByVal e As DrateVo.Wpf.ViewModelCollectionItemCreatingEventArgs(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)) Handles _DownActions.ItemCreating
            e.ViewModel = New MultiActionSubActionViewModel(e.Item)
        End Sub
        Private Sub DownActions_ItemDisposing(ByVal sender As Object, ByVal e As DrateVo.Wpf.ViewModelCollectionItemDisposingEventArgs(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)) Handles _DownActions.ItemDisposing
        End Sub

        Public Property LeftActions As DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)
            Get
                Return _LeftActions
            End Get
            Set(ByVal value As DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel))
                Dim OldValue = _LeftActions
                If DrateVo.Wpf.NotifyPropertyChanged.ChangeIfDifferent(_LeftActions, value) Then Me.OnExtendedPropertyChanged(NameOf(LeftActions), OldValue, value)
            End Set
        End Property
        Private WithEvents _LeftActions As DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)
        Private Sub LeftActions_ItemCreating(ByVal sender As Object, ByVal e As DrateVo.Wpf.ViewModelCollectionItemCreatingEventArgs(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)) Handles _LeftActions.ItemCreating
            e.ViewModel = New MultiActionSubActionViewModel(e.Item)
        End Sub
        Private Sub LeftActions_ItemDisposing(ByVal sender As Object, ByVal e As DrateVo.Wpf.ViewModelCollectionItemDisposingEventArgs(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)) Handles _LeftActions.ItemDisposing
        End Sub

        Public Property RightActions As DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)
            Get
                Return _RightActions
            End Get
            Set(ByVal value As DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel))
                Dim OldValue = _RightActions
                If DrateVo.Wpf.NotifyPropertyChanged.ChangeIfDifferent(_RightActions, value) Then Me.OnExtendedPropertyChanged(NameOf(RightActions), OldValue, value)
            End Set
        End Property
        Private WithEvents _RightActions As DrateVo.Wpf.ViewModelCollection(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)
        Private Sub RightActions_ItemCreating(ByVal sender As Object, ByVal e As DrateVo.Wpf.ViewModelCollectionItemCreatingEventArgs(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)) Handles _RightActions.ItemCreating
            e.ViewModel = New MultiActionSubActionViewModel(e.Item)
        End Sub
        Private Sub RightActions_ItemDisposing(ByVal sender As Object, ByVal e As DrateVo.Wpf.ViewModelCollectionItemDisposingEventArgs(Of KeyBinding.Actions.Button.MultiActionSubAction, MultiActionSubActionViewModel)) Handles _RightActions.ItemDisposing
        End Sub
#End Region
    End Class
End Namespace
