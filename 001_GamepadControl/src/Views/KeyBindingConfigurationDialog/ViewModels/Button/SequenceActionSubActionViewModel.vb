' Edits one step of a sequence action: the user picks a button action type, the step's Action is
' replaced by a fresh instance of that type, and a matching sub view model is built to edit the
' new action's settings. Remove, MoveUp and MoveDown only raise events carrying this instance, so
' the owning list does the actual change. Validity flows upward: a change of Target.Action
' rebuilds SubViewModel, and that sub view model's IsValid changes are raised again as this
' object's IsValid.
Imports DrateVo.Wpf
Imports DrateVo.Extensions
Imports GamepadControl.KeyBinding.Actions
Imports GamepadControl.KeyBinding.Actions.Button
Imports GamepadControl.GamepadData
Imports GamepadControl.Views.KeyBindingConfigurationDialog.ViewModels

Namespace Views.KeyBindingConfigurationDialog.ViewModels.Button
Public Class SequenceActionSubActionViewModel
    Inherits ViewModelBase(Of SequenceActionSubAction)

    Public Event Remove(Sender As SequenceActionSubActionViewModel)
    Public ReadOnly Property RemoveCommand As DelegateCommand
        Get
            ' A Static local in an instance getter is kept per instance, so each view model builds
            ' its command once on first read and returns that same object afterwards; the other
            ' two commands work the same way.
            Static Command As New DelegateCommand(Sub() RaiseEvent Remove(Me))
            Return Command
        End Get
    End Property

    Public Event MoveUp(Sender As SequenceActionSubActionViewModel)
    Public ReadOnly Property MoveUpCommand As DelegateCommand
        Get
            Static Command As New DelegateCommand(Sub() RaiseEvent MoveUp(Me))
            Return Command
        End Get
    End Property

    Public Event MoveDown(Sender As SequenceActionSubActionViewModel)
    Public ReadOnly Property MoveDownCommand As DelegateCommand
        Get
            Static Command As New DelegateCommand(Sub() RaiseEvent MoveDown(Me))
            Return Command
        End Get
    End Property

    Public ReadOnly Property AvailableActionTypes As IEnumerable(Of Type)
        Get
            ' Only action types for button input are offered, since a sequence step here holds a
            ' button action.
            Return KeyBindingAction.SubTypesOfInputKind(GamepadInputKind.Button)
        End Get
    End Property

    Public Property SelectedActionType As Type
        Get
            If Target.Action Is Nothing Then Return Nothing Else Return Target.Action.GetType
        End Get
        Set(value As Type)
            ' Selecting the type already in use returns early, so re-picking it keeps the
            ' configured action instead of resetting it to a default instance.
            If Target.Action IsNot Nothing AndAlso Target.Action.GetType Is value Then Return

            ' Assigning Target.Action raises its Action change, which Target_PropertyChanged turns
            ' into a rebuilt SubViewModel.
            Target.Action = value.RunDefaultConstructor(Of ButtonKeyBindingActionBase)
        End Set
    End Property

    Private _SubViewModel As KeyBindingConfigurationDialogSubViewModel = Nothing
    Public Property SubViewModel As KeyBindingConfigurationDialogSubViewModel
        Get
            Return _SubViewModel
        End Get
        Private Set(value As KeyBindingConfigurationDialogSubViewModel)
            If _SubViewModel Is value Then Return

            Dim OldValue = _SubViewModel
            ' The handler moves from the old sub view model to the new one, so only the current
            ' editor can forward its IsValid changes here.
            If _SubViewModel IsNot Nothing Then RemoveHandler _SubViewModel.ExtendedPropertyChanged, AddressOf SubViewModel_ExtendedPropertyChanged
            _SubViewModel = value
            If _SubViewModel IsNot Nothing Then AddHandler _SubViewModel.ExtendedPropertyChanged, AddressOf SubViewModel_ExtendedPropertyChanged
            OnExtendedPropertyChanged("SubViewModel", OldValue, value)
        End Set
    End Property

    Public Sub New(NewTarget As SequenceActionSubAction)
        MyBase.New(NewTarget)
        ' The handlers are registered before the first UpdateSubViewModel call, so later Action
        ' changes are caught; that call builds the editor for an action that is already set.
        AddExternalPropertyDependency("IsValid", Target, "Action")
        AddExternalPropertyChangedHandler(Target, {"Action"}, AddressOf Target_PropertyChanged)
        UpdateSubViewModel()
    End Sub

    Private Sub Target_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "Action" : UpdateSubViewModel()
        End Select
    End Sub

    Private Sub SubViewModel_ExtendedPropertyChanged(sender As Object, e As DrateVo.Wpf.ExtendedPropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "IsValid" : OnPropertyChanged("IsValid")
        End Select
    End Sub

    Private Sub UpdateSubViewModel()
        SubViewModel = If(Target.Action Is Nothing, Nothing, KeyBindingConfigurationDialogSubViewModel.GetViewModelFor(Target.Action))
    End Sub

    <Dependency("SubViewModel")>
    Public ReadOnly Property IsValid As Boolean
        Get
            ' False when no action is chosen, when no editor exists, or when the editor itself
            ' reports invalid.
            Return Target.Action IsNot Nothing AndAlso SubViewModel IsNot Nothing AndAlso SubViewModel.IsValid
        End Get
    End Property
End Class
End Namespace
