' Presents a button action made of four ordered lists of named sub-actions (up, down, left, right)
' for editing in the key binding dialog. The constructor wraps each model list in a
' ViewModelCollection, whose ItemCreating and ItemDisposing events let this class build a
' MultiActionSubActionViewModel per item and wire its Remove, MoveUp, MoveDown and PropertyChanged
' events back to handlers for that same list. Those handlers and the add commands edit the model
' lists, and the view model collections then follow those lists. IsValid combines the validity of
' every sub-action with a rule that at least one list must hold an item, and it is re-raised from
' several events so the dialog sees each change.
Imports DrateVo.Wpf
Imports GamepadControl.KeyBinding.Actions.Button

Namespace Views.KeyBindingConfigurationDialog.ViewModels.Button

    ''' <summary>
    ''' The fully qualified name is needed because this view model class has the same simple name as
    ''' the model type it is marked for.
    ''' </summary>
    <ViewModelFor(GetType(Global.GamepadControl.KeyBinding.Actions.Button.MultiAction))>
    Public Class MultiAction
        Inherits KeyBindingConfigurationDialogSubViewModel

        ''' <summary>
        ''' Refers to the same object handed to the base constructor, but typed as the model
        ''' MultiAction so its four lists can be reached without casting; it is set once, in the
        ''' constructor.
        ''' </summary>
        Public ReadOnly Property CastedTarget As Global.GamepadControl.KeyBinding.Actions.Button.MultiAction

        Public Sub New(NewTarget As Global.GamepadControl.KeyBinding.Actions.Button.MultiAction)
            MyBase.New(NewTarget)
            ' Must be set before the dependency and collection setup below, because each of those
            ' steps reads the target's lists through this property.
            Me.CastedTarget = NewTarget

            ' IsValid also depends on how many sub-actions exist, not only on whether each one is
            ' valid. These dependencies raise IsValid whenever any of the four target lists grows
            ' or shrinks, including when one becomes empty; Actions_ItemsChanged raises it again
            ' once the sub-action view models follow.
            Me.AddExternalPropertyDependency("IsValid", Me.CastedTarget.UpActions, "Count")
            Me.AddExternalPropertyDependency("IsValid", Me.CastedTarget.DownActions, "Count")
            Me.AddExternalPropertyDependency("IsValid", Me.CastedTarget.LeftActions, "Count")
            Me.AddExternalPropertyDependency("IsValid", Me.CastedTarget.RightActions, "Count")

            ' Assigning through the property sets the WithEvents field, which attaches the
            ' ItemCreating, ItemDisposing and ItemsChanged handlers before SynchronizeWithList
            ' runs, so any view models created for items already in the list get their event
            ' wiring too.
            Me.UpActions = New ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel)(New ObservableCollectionSource(Of MultiActionSubAction)(Me.CastedTarget.UpActions))
            Me.UpActions.SynchronizeWithList(Me.CastedTarget.UpActions)

            ' Same setup as UpActions, for the down list; each list gets its own source and
            ' collection so they never share view models.
            Me.DownActions = New ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel)(New ObservableCollectionSource(Of MultiActionSubAction)(Me.CastedTarget.DownActions))
            Me.DownActions.SynchronizeWithList(Me.CastedTarget.DownActions)

            Me.LeftActions = New ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel)(New ObservableCollectionSource(Of MultiActionSubAction)(Me.CastedTarget.LeftActions))
            Me.LeftActions.SynchronizeWithList(Me.CastedTarget.LeftActions)

            Me.RightActions = New ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel)(New ObservableCollectionSource(Of MultiActionSubAction)(Me.CastedTarget.RightActions))
            Me.RightActions.SynchronizeWithList(Me.CastedTarget.RightActions)
        End Sub

        ''' <summary>
        ''' Shared by the sub-action view models of all four lists; only IsValid is forwarded, so
        ''' that a sub-action turning valid or invalid makes the parent re-evaluate, and every other
        ''' property name is ignored.
        ''' </summary>
        Private Sub Action_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            Select Case e.PropertyName
                Case "IsValid"
                    Me.OnPropertyChanged("IsValid")
            End Select
        End Sub

        ''' <summary>
        ''' A list's Count notice comes before its sub-action view model is created or disposed, so
        ''' IsValid is announced again once the view models follow the list.
        ''' </summary>
        Private Sub Actions_ItemsChanged(sender As Object, e As EventArgs) Handles _UpActions.ItemsChanged, _DownActions.ItemsChanged, _LeftActions.ItemsChanged, _RightActions.ItemsChanged
            Me.OnPropertyChanged("IsValid")
        End Sub

        ''' <summary>
        ''' Returns False if any sub-action view model in any list is invalid, or if all four lists
        ''' are empty; for example one valid up action with the other lists empty gives True, while
        ''' four empty lists give False.
        ''' </summary>
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' All returns True for an empty sequence, so an empty list never fails these
                ' checks; that is why the separate count test below is needed.
                If Not Me.UpActions.ViewModels.All(Function(ByVal i As MultiActionSubActionViewModel) i.IsValid) Then Return False
                If Not Me.DownActions.ViewModels.All(Function(ByVal i As MultiActionSubActionViewModel) i.IsValid) Then Return False
                If Not Me.LeftActions.ViewModels.All(Function(ByVal i As MultiActionSubActionViewModel) i.IsValid) Then Return False
                If Not Me.RightActions.ViewModels.All(Function(ByVal i As MultiActionSubActionViewModel) i.IsValid) Then Return False

                ' Counts are read from the model lists, not the view model collections, so this
                ' test is correct even before the view models have caught up with a change.
                If Me.CastedTarget.UpActions.Count = 0 AndAlso Me.CastedTarget.DownActions.Count = 0 AndAlso Me.CastedTarget.LeftActions.Count = 0 AndAlso Me.CastedTarget.RightActions.Count = 0 Then Return False

                Return True
            End Get
        End Property

#Region "UpActions"

        ''' <summary>
        ''' Declared WithEvents so the Handles clauses follow whichever collection is assigned;
        ''' replacing the collection detaches the handlers from the old one.
        ''' </summary>
        Private WithEvents _UpActions As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel)
        Public Property UpActions As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel)
            Get
                Return _UpActions
            End Get
            Set(value As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel))
                Dim OldValue As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel) = _UpActions
                ' The extended notice, carrying both the old and the new collection, is raised
                ' only when ChangeIfDifferent reports that the field was replaced.
                If NotifyPropertyChanged.ChangeIfDifferent(_UpActions, value) Then
                    Me.OnExtendedPropertyChanged("UpActions", OldValue, value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Each new view model is wired to the up-list handlers, so its remove and move requests
        ''' act only on UpActions, while its validity changes go to the shared
        ''' Action_PropertyChanged.
        ''' </summary>
        Private Sub UpActions_ItemCreating(sender As Object, e As ViewModelCollectionItemCreatingEventArgs(Of MultiActionSubAction, MultiActionSubActionViewModel)) Handles _UpActions.ItemCreating
            e.ViewModel = New MultiActionSubActionViewModel(e.Item)
            AddHandler e.ViewModel.Remove, AddressOf UpAction_Remove
            AddHandler e.ViewModel.PropertyChanged, AddressOf Action_PropertyChanged
            AddHandler e.ViewModel.MoveUp, AddressOf UpAction_MoveUp
            AddHandler e.ViewModel.MoveDown, AddressOf UpAction_MoveDown
        End Sub

        ''' <summary>
        ''' Detaches exactly the handlers attached in UpActions_ItemCreating, so a disposed view
        ''' model can no longer reach this instance or keep it alive through those delegates.
        ''' </summary>
        Private Sub UpActions_ItemDisposing(sender As Object, e As ViewModelCollectionItemDisposingEventArgs(Of MultiActionSubAction, MultiActionSubActionViewModel)) Handles _UpActions.ItemDisposing
            RemoveHandler e.ViewModel.Remove, AddressOf UpAction_Remove
            RemoveHandler e.ViewModel.PropertyChanged, AddressOf Action_PropertyChanged
            RemoveHandler e.ViewModel.MoveUp, AddressOf UpAction_MoveUp
            RemoveHandler e.ViewModel.MoveDown, AddressOf UpAction_MoveDown
        End Sub

        Private Sub UpAction_Remove(ByVal Sender As MultiActionSubActionViewModel)
            ' Only the model list is changed; the view model collection reacts through its source
            ' and disposes the matching view model, which runs UpActions_ItemDisposing.
            Me.CastedTarget.UpActions.Remove(Sender.Target)
        End Sub

        Private Sub UpAction_MoveUp(ByVal Sender As MultiActionSubActionViewModel)
            ' IndexOf gives -1 when the item is not in the list, which fails the test below, so
            ' nothing moves.
            Dim CurrentIndex As Integer = Me.CastedTarget.UpActions.IndexOf(Sender.Target)
            ' Index 0 is already at the top; for example index 2 moves to 1, and index 0 stays
            ' put.
            If CurrentIndex > 0 Then
                Me.CastedTarget.UpActions.Move(CurrentIndex, CurrentIndex - 1)
            End If
        End Sub

        Private Sub UpAction_MoveDown(ByVal Sender As MultiActionSubActionViewModel)
            Dim CurrentIndex As Integer = Me.CastedTarget.UpActions.IndexOf(Sender.Target)
            ' With three items, index 2 is the last and stays put, while index 0 moves to 1.
            If CurrentIndex < Me.CastedTarget.UpActions.Count - 1 Then
                Me.CastedTarget.UpActions.Move(CurrentIndex, CurrentIndex + 1)
            End If
        End Sub

#End Region

#Region "DownActions"

        Private WithEvents _DownActions As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel)
        Public Property DownActions As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel)
            Get
                Return _DownActions
            End Get
            Set(value As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel))
                Dim OldValue As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel) = _DownActions
                If NotifyPropertyChanged.ChangeIfDifferent(_DownActions, value) Then
                    Me.OnExtendedPropertyChanged("DownActions", OldValue, value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Mirrors the up-list wiring, but with the down-list handlers, so requests from these view
        ''' models edit DownActions only.
        ''' </summary>
        Private Sub DownActions_ItemCreating(sender As Object, e As ViewModelCollectionItemCreatingEventArgs(Of MultiActionSubAction, MultiActionSubActionViewModel)) Handles _DownActions.ItemCreating
            e.ViewModel = New MultiActionSubActionViewModel(e.Item)
            AddHandler e.ViewModel.Remove, AddressOf DownAction_Remove
            AddHandler e.ViewModel.PropertyChanged, AddressOf Action_PropertyChanged
            AddHandler e.ViewModel.MoveUp, AddressOf DownAction_MoveUp
            AddHandler e.ViewModel.MoveDown, AddressOf DownAction_MoveDown
        End Sub

        ''' <summary>
        ''' Must remove the same four handlers that DownActions_ItemCreating attached.
        ''' </summary>
        Private Sub DownActions_ItemDisposing(sender As Object, e As ViewModelCollectionItemDisposingEventArgs(Of MultiActionSubAction, MultiActionSubActionViewModel)) Handles _DownActions.ItemDisposing
            RemoveHandler e.ViewModel.Remove, AddressOf DownAction_Remove
            RemoveHandler e.ViewModel.PropertyChanged, AddressOf Action_PropertyChanged
            RemoveHandler e.ViewModel.MoveUp, AddressOf DownAction_MoveUp
            RemoveHandler e.ViewModel.MoveDown, AddressOf DownAction_MoveDown
        End Sub

        Private Sub DownAction_Remove(ByVal Sender As MultiActionSubActionViewModel)
            Me.CastedTarget.DownActions.Remove(Sender.Target)
        End Sub

        ''' <summary>
        ''' Same rule as for the up list: an item at index 0 or not found is not moved.
        ''' </summary>
        Private Sub DownAction_MoveUp(ByVal Sender As MultiActionSubActionViewModel)
            Dim CurrentIndex As Integer = Me.CastedTarget.DownActions.IndexOf(Sender.Target)
            If CurrentIndex > 0 Then
                Me.CastedTarget.DownActions.Move(CurrentIndex, CurrentIndex - 1)
            End If
        End Sub

        Private Sub DownAction_MoveDown(ByVal Sender As MultiActionSubActionViewModel)
            Dim CurrentIndex As Integer = Me.CastedTarget.DownActions.IndexOf(Sender.Target)
            ' The last item, at index Count - 1, cannot move further down, so it is left in place.
            If CurrentIndex < Me.CastedTarget.DownActions.Count - 1 Then
                Me.CastedTarget.DownActions.Move(CurrentIndex, CurrentIndex + 1)
            End If
        End Sub

#End Region

#Region "LeftActions"

        Private WithEvents _LeftActions As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel)
        Public Property LeftActions As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel)
            Get
                Return _LeftActions
            End Get
            Set(value As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel))
                Dim OldValue As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel) = _LeftActions
                If NotifyPropertyChanged.ChangeIfDifferent(_LeftActions, value) Then
                    Me.OnExtendedPropertyChanged("LeftActions", OldValue, value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Wires each new left-list view model to the left handlers, plus the shared validity
        ''' forwarder.
        ''' </summary>
        Private Sub LeftActions_ItemCreating(sender As Object, e As ViewModelCollectionItemCreatingEventArgs(Of MultiActionSubAction, MultiActionSubActionViewModel)) Handles _LeftActions.ItemCreating
            e.ViewModel = New MultiActionSubActionViewModel(e.Item)
            AddHandler e.ViewModel.Remove, AddressOf LeftAction_Remove
            AddHandler e.ViewModel.PropertyChanged, AddressOf Action_PropertyChanged
            AddHandler e.ViewModel.MoveUp, AddressOf LeftAction_MoveUp
            AddHandler e.ViewModel.MoveDown, AddressOf LeftAction_MoveDown
        End Sub

        ''' <summary>
        ''' Undoes the wiring from LeftActions_ItemCreating when the collection disposes a view
        ''' model.
        ''' </summary>
        Private Sub LeftActions_ItemDisposing(sender As Object, e As ViewModelCollectionItemDisposingEventArgs(Of MultiActionSubAction, MultiActionSubActionViewModel)) Handles _LeftActions.ItemDisposing
            RemoveHandler e.ViewModel.Remove, AddressOf LeftAction_Remove
            RemoveHandler e.ViewModel.PropertyChanged, AddressOf Action_PropertyChanged
            RemoveHandler e.ViewModel.MoveUp, AddressOf LeftAction_MoveUp
            RemoveHandler e.ViewModel.MoveDown, AddressOf LeftAction_MoveDown
        End Sub

        Private Sub LeftAction_Remove(ByVal Sender As MultiActionSubActionViewModel)
            Me.CastedTarget.LeftActions.Remove(Sender.Target)
        End Sub

        Private Sub LeftAction_MoveUp(ByVal Sender As MultiActionSubActionViewModel)
            Dim CurrentIndex As Integer = Me.CastedTarget.LeftActions.IndexOf(Sender.Target)
            ' For example with items at 0 and 1, moving up item 1 swaps it to 0; moving up item 0
            ' does nothing.
            If CurrentIndex > 0 Then
                Me.CastedTarget.LeftActions.Move(CurrentIndex, CurrentIndex - 1)
            End If
        End Sub

        Private Sub LeftAction_MoveDown(ByVal Sender As MultiActionSubActionViewModel)
            Dim CurrentIndex As Integer = Me.CastedTarget.LeftActions.IndexOf(Sender.Target)
            ' Guards against moving the last left item past the end of the list.
            If CurrentIndex < Me.CastedTarget.LeftActions.Count - 1 Then
                Me.CastedTarget.LeftActions.Move(CurrentIndex, CurrentIndex + 1)
            End If
        End Sub

#End Region

#Region "RightActions"

        Private WithEvents _RightActions As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel)
        Public Property RightActions As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel)
            Get
                Return _RightActions
            End Get
            Set(value As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel))
                Dim OldValue As ViewModelCollection(Of MultiActionSubAction, MultiActionSubActionViewModel) = _RightActions
                If NotifyPropertyChanged.ChangeIfDifferent(_RightActions, value) Then
                    Me.OnExtendedPropertyChanged("RightActions", OldValue, value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Wires each new right-list view model to the right handlers, plus the shared validity
        ''' forwarder.
        ''' </summary>
        Private Sub RightActions_ItemCreating(sender As Object, e As ViewModelCollectionItemCreatingEventArgs(Of MultiActionSubAction, MultiActionSubActionViewModel)) Handles _RightActions.ItemCreating
            e.ViewModel = New MultiActionSubActionViewModel(e.Item)
            AddHandler e.ViewModel.Remove, AddressOf RightAction_Remove
            AddHandler e.ViewModel.PropertyChanged, AddressOf Action_PropertyChanged
            AddHandler e.ViewModel.MoveUp, AddressOf RightAction_MoveUp
            AddHandler e.ViewModel.MoveDown, AddressOf RightAction_MoveDown
        End Sub

        ''' <summary>
        ''' Undoes the wiring from RightActions_ItemCreating, keeping each attach and detach paired.
        ''' </summary>
        Private Sub RightActions_ItemDisposing(sender As Object, e As ViewModelCollectionItemDisposingEventArgs(Of MultiActionSubAction, MultiActionSubActionViewModel)) Handles _RightActions.ItemDisposing
            RemoveHandler e.ViewModel.Remove, AddressOf RightAction_Remove
            RemoveHandler e.ViewModel.PropertyChanged, AddressOf Action_PropertyChanged
            RemoveHandler e.ViewModel.MoveUp, AddressOf RightAction_MoveUp
            RemoveHandler e.ViewModel.MoveDown, AddressOf RightAction_MoveDown
        End Sub

        Private Sub RightAction_Remove(ByVal Sender As MultiActionSubActionViewModel)
            Me.CastedTarget.RightActions.Remove(Sender.Target)
        End Sub

        Private Sub RightAction_MoveUp(ByVal Sender As MultiActionSubActionViewModel)
            Dim CurrentIndex As Integer = Me.CastedTarget.RightActions.IndexOf(Sender.Target)
            ' Top item or an item not found stays put; otherwise it swaps with the one above it.
            If CurrentIndex > 0 Then
                Me.CastedTarget.RightActions.Move(CurrentIndex, CurrentIndex - 1)
            End If
        End Sub

        Private Sub RightAction_MoveDown(ByVal Sender As MultiActionSubActionViewModel)
            Dim CurrentIndex As Integer = Me.CastedTarget.RightActions.IndexOf(Sender.Target)
            ' The last right item cannot move down; every other item swaps with the one below it.
            If CurrentIndex < Me.CastedTarget.RightActions.Count - 1 Then
                Me.CastedTarget.RightActions.Move(CurrentIndex, CurrentIndex + 1)
            End If
        End Sub

#End Region

#Region "New Action"

        Public ReadOnly Property AddNewUpActionCommand As DelegateCommand
            Get
                ' A Static local in an instance getter is kept per instance, so each view model
                ' builds this command once on first read and returns that same command afterwards;
                ' its lambda acts on this instance's target.
                Static _Command As DelegateCommand = New DelegateCommand(
                    Sub()
                        ' Adds a sub-action with the default name "Neue Aktion" and no action set;
                        ' the list's Count notice and ItemCreating then update IsValid and create
                        ' its view model.
                        Me.CastedTarget.UpActions.Add(New MultiActionSubAction With {
                            .Name = "Neue Aktion",
                            .Action = Nothing
                        })
                    End Sub
                )
                Return _Command
            End Get
        End Property

        Public ReadOnly Property AddNewDownActionCommand As DelegateCommand
            Get
                Static _Command As DelegateCommand = New DelegateCommand(
                    Sub()
                        ' Same as the up command, but appends to the down list.
                        Me.CastedTarget.DownActions.Add(New MultiActionSubAction With {
                            .Name = "Neue Aktion",
                            .Action = Nothing
                        })
                    End Sub
                )
                Return _Command
            End Get
        End Property

        Public ReadOnly Property AddNewLeftActionCommand As DelegateCommand
            Get
                Static _Command As DelegateCommand = New DelegateCommand(
                    Sub()
                        ' Same as the up command, but appends to the left list.
                        Me.CastedTarget.LeftActions.Add(New MultiActionSubAction With {
                            .Name = "Neue Aktion",
                            .Action = Nothing
                        })
                    End Sub
                )
                Return _Command
            End Get
        End Property

        Public ReadOnly Property AddNewRightActionCommand As DelegateCommand
            Get
                Static _Command As DelegateCommand = New DelegateCommand(
                    Sub()
                        ' Same as the up command, but appends to the right list.
                        Me.CastedTarget.RightActions.Add(New MultiActionSubAction With {
                            .Name = "Neue Aktion",
                            .Action = Nothing
                        })
                    End Sub
                )
                Return _Command
            End Get
        End Property

#End Region

    End Class

End Namespace
