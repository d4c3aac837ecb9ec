' Supplies the settings view model for a sequence button action, which is an ordered list of steps
' that each have their own step view model. A ViewModelCollection keeps the step view models in
' step with CastedTarget.Actions. The commands and step events only edit that list, and the
' collection creates or disposes view models to match. Validity needs at least one step with every
' step valid. It is re-announced on step count changes, on collection updates and on each step's
' own IsValid notice.
Imports DrateVo.Wpf

Namespace Views.KeyBindingConfigurationDialog.ViewModels.Button
    ''' <summary>
    ''' Represents the ViewModel for a keybinding.
    ''' </summary>
    <ViewModelFor(GetType(KeyBinding.Actions.Button.SequenceAction))> _
    Public Class SequenceAction
        Inherits KeyBindingConfigurationDialogSubViewModel

        ''' <summary>
        ''' The field is declared WithEvents so that the Handles clauses below move to whatever
        ''' collection is assigned through Actions.
        ''' </summary>
        Private WithEvents _Actions As ViewModelCollection(Of GamepadControl.KeyBinding.Actions.Button.SequenceActionSubAction, SequenceActionSubActionViewModel)

        Private _CastedTarget As KeyBinding.Actions.Button.SequenceAction

        Public ReadOnly Property AddNewUpActionCommand As DelegateCommand
            Get
                ' The command is built once per instance. Each run appends a step with no action
                ' at the end of the list, and ItemCreating then supplies that step's view model.
                Static _AddNewUpActionCommand As New DelegateCommand(
                    Sub()
                        Me.CastedTarget.Actions.Add(
                            New KeyBinding.Actions.Button.SequenceActionSubAction() With {
                                .Action = Nothing
                                }
                        )
                    End Sub
                )
                Return _AddNewUpActionCommand
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' All is True when there are no view models, so the count check is what rejects an
                ' empty sequence; with three steps of which one is invalid, the result is False.
                If Me.CastedTarget.Actions.Count() = 0 OrElse Not Me.Actions.ViewModels.All(Function(i As SequenceActionSubActionViewModel) i.IsValid()) Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        Public Property Actions As ViewModelCollection(Of KeyBinding.Actions.Button.SequenceActionSubAction, SequenceActionSubActionViewModel)
            Get
                Return Me._Actions
            End Get
            Set(ByVal Value As ViewModelCollection(Of KeyBinding.Actions.Button.SequenceActionSubAction, SequenceActionSubActionViewModel))
                Me.ChangeIfDifferent(Me._Actions, Value)
            End Set
        End Property
        Private Sub Actions_ItemCreating(ByVal sender As Object, ByVal e As DrateVo.Wpf.ViewModelCollectionItemCreatingEventArgs(Of KeyBinding.Actions.Button.SequenceActionSubAction, SequenceActionSubActionViewModel)) Handles _Actions.ItemCreating
            ' Each step view model is subscribed here for its remove and move requests and for its
            ' validity notices.
            e.ViewModel = New SequenceActionSubActionViewModel(e.Item)
            AddHandler e.ViewModel.Remove, AddressOf Action_Remove
            AddHandler e.ViewModel.PropertyChanged, AddressOf Action_PropertyChanged
            AddHandler e.ViewModel.MoveUp, AddressOf Action_MoveUp
            AddHandler e.ViewModel.MoveDown, AddressOf Action_MoveDown
        End Sub
        Private Sub Actions_ItemDisposing(ByVal sender As Object, ByVal e As DrateVo.Wpf.ViewModelCollectionItemDisposingEventArgs(Of KeyBinding.Actions.Button.SequenceActionSubAction, SequenceActionSubActionViewModel)) Handles _Actions.ItemDisposing
            ' The same four handlers that ItemCreating added are removed here, so a disposed step
            ' view model no longer edits the list or re-raises IsValid; the two sets of handlers
            ' must stay paired.
            RemoveHandler e.ViewModel.Remove, AddressOf Action_Remove
            RemoveHandler e.ViewModel.PropertyChanged, AddressOf Action_PropertyChanged
            RemoveHandler e.ViewModel.MoveUp, AddressOf Action_MoveUp
            RemoveHandler e.ViewModel.MoveDown, AddressOf Action_MoveDown
        End Sub

        ''' <summary>
        ''' The step count's notice comes before the step's view model is created or disposed, so
        ''' IsValid is announced again once the view models follow the list.
        ''' </summary>
        Private Sub Actions_ItemsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _Actions.ItemsChanged
            Me.OnPropertyChanged("IsValid")
        End Sub

        Private Sub Action_Remove(ByVal Sender As SequenceActionSubActionViewModel)
            ' Only the model list changes here; the step's view model goes away through
            ' ItemDisposing as the collection follows the list.
            Me.CastedTarget.Actions.Remove(Sender.Target)
        End Sub
        Private Sub Action_MoveUp(ByVal Sender As SequenceActionSubActionViewModel)
            Dim SenderIndex As Integer = Me.CastedTarget.Actions.IndexOf(Sender.Target)
            ' The first step cannot move up. For example, with steps A, B, C, moving B up gives
            ' Move(1, 0) and the order B, A, C.
            If SenderIndex > 0 Then
                Me.CastedTarget.Actions.Move(SenderIndex, SenderIndex - 1)
            End If
        End Sub
        Private Sub Action_MoveDown(ByVal Sender As SequenceActionSubActionViewModel)
            Dim SenderIndex As Integer = Me.CastedTarget.Actions.IndexOf(Sender.Target)
            ' The last step cannot move down: for C at index 2 of three steps, 2 is not below
            ' Count - 1 = 2, so nothing happens.
            If SenderIndex < Me.CastedTarget.Actions.Count - 1 Then
                Me.CastedTarget.Actions.Move(SenderIndex, SenderIndex + 1)
            End If
        End Sub

        ''' <summary>
        ''' Gets the binding's action, already cast to the proper type.
        ''' </summary>
        Public ReadOnly Property CastedTarget As KeyBinding.Actions.Button.SequenceAction
            Get
                Return Me._CastedTarget
            End Get
        End Property

        Public Sub New(ByVal NewTarget As KeyBinding.Actions.Button.SequenceAction)
            MyBase.New(NewTarget)
            Me._CastedTarget = NewTarget

            ' A change in the step count re-raises IsValid. Adding the first step or removing the
            ' last one therefore updates validity; Actions_ItemsChanged raises it again once the
            ' step view models follow.
            Me.AddExternalPropertyDependency("IsValid", Me._CastedTarget.Actions, "Count")

            ' Creating ViewModels for the collection
            Me.Actions = New ViewModelCollection(Of KeyBinding.Actions.Button.SequenceActionSubAction, SequenceActionSubActionViewModel)(New DrateVo.Wpf.ObservableCollectionSource(Of KeyBinding.Actions.Button.SequenceActionSubAction)(Me._CastedTarget.Actions))
            ' Assigning Actions first attaches the Handles clauses, so ItemCreating wires every
            ' step view model the collection makes for the steps already in the list.
            Me.Actions.SynchronizeWithList(Me.CastedTarget.Actions)
        End Sub

        Private Sub Action_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            Select Case e.PropertyName
                ' A step's validity change can change the sequence's validity, so it is
                ' re-announced here.
                Case "IsValid"
                    Me.OnPropertyChanged("IsValid")
            End Select
        End Sub
    End Class
End Namespace
