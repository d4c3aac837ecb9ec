' Wraps one step of a multi-action button binding for the configuration dialog. The user picks the
' step's action type, and a sub view model chosen for the current action supplies its settings and
' validity. Changing SelectedActionType replaces Target.Action. The target's Action notice then
' calls UpdateSubViewModel, and the new SubViewModel in turn re-announces IsValid. Removing and
' reordering are only requested through events raised with this instance, and whoever handles them
' changes the list.
Imports DrateVo.Wpf

Namespace Views.KeyBindingConfigurationDialog.ViewModels.Button
    ''' <summary>
    ''' Represents the ViewModel for a keybinding.
    ''' </summary>
    Public Class MultiActionSubActionViewModel
        Inherits DrateVo.Wpf.ViewModelBase(Of GamepadControl.KeyBinding.Actions.Button.MultiActionSubAction)
        Public Event Remove(ByVal Sender As MultiActionSubActionViewModel)
        ''' <summary>
        ''' Static locals in an instance property are kept per instance, so each view model builds
        ''' its command on first read and returns that same object afterwards; the two move commands
        ''' below work the same way.
        ''' </summary>
        Public ReadOnly Property RemoveCommand As DrateVo.Wpf.DelegateCommand
            Get
                Static _RemoveCommand As New DrateVo.Wpf.DelegateCommand(Sub() RaiseEvent Remove(Me))
                Return _RemoveCommand
            End Get
        End Property

        Public Event MoveUp(ByVal Sender As MultiActionSubActionViewModel)
        Public ReadOnly Property MoveUpCommand As DrateVo.Wpf.DelegateCommand
            Get
                Static _MoveUpCommand As New DrateVo.Wpf.DelegateCommand(Sub() RaiseEvent MoveUp(Me))
                Return _MoveUpCommand
            End Get
        End Property

        Public Event MoveDown(ByVal Sender As MultiActionSubActionViewModel)
        Public ReadOnly Property MoveDownCommand As DrateVo.Wpf.DelegateCommand
            Get
                Static _MoveDownCommand As New DrateVo.Wpf.DelegateCommand(Sub() RaiseEvent MoveDown(Me))
                Return _MoveDownCommand
            End Get
        End Property

        Public ReadOnly Property AvailableActionTypes As IEnumerable(Of Type)
            Get
                ' The choices offered are the action subtypes that KeyBindingAction reports for
                ' button input.
                Return KeyBinding.Actions.KeyBindingAction.SubTypesOfInputKind(GamepadData.GamepadInputKind.Button)
            End Get
        End Property

        Public Property SelectedActionType As Type
            Get
                If Me.Target.Action Is Nothing Then Return Nothing
                Return Me.Target.Action.GetType()
            End Get
            Set(ByVal value As Type)
                ' Picking the type the action already has keeps the existing action and its
                ' settings; only a different type builds a fresh default-constructed action in
                ' place of the old one.
                If Not Me.Target.Action Is Nothing AndAlso Me.Target.Action.GetType() Is value Then Exit Property

                ' Assigning Target.Action raises the target's Action notice, which reaches
                ' Target_PropertyChanged and swaps SubViewModel.
                Me.Target.Action = DrateVo.Extensions.Extensions.RunDefaultConstructor(Of KeyBinding.Actions.Button.ButtonKeyBindingActionBase)(value)
            End Set
        End Property

        Private _SubViewModel As KeyBindingConfigurationDialogSubViewModel = Nothing

        ''' <summary>
        ''' The action's sub viewmodel.
        ''' </summary>
        Public Property SubViewModel() As KeyBindingConfigurationDialogSubViewModel
            Get
                Return Me._SubViewModel
            End Get
            Private Set(ByVal value As KeyBindingConfigurationDialogSubViewModel)
                If Me._SubViewModel Is value Then Exit Property
                Dim OldValue As KeyBindingConfigurationDialogSubViewModel = _SubViewModel
                ' Only the current sub view model stays subscribed, so one that has been replaced
                ' can no longer re-raise IsValid here.
                If Not Me._SubViewModel Is Nothing Then RemoveHandler Me._SubViewModel.ExtendedPropertyChanged, AddressOf SubViewModel_ExtendedPropertyChanged
                Me._SubViewModel = value
                If Not Me._SubViewModel Is Nothing Then AddHandler Me._SubViewModel.ExtendedPropertyChanged, AddressOf SubViewModel_ExtendedPropertyChanged
                ' OnPropertyChanged event
                Me.OnExtendedPropertyChanged("SubViewModel", OldValue, value)
            End Set
        End Property

        <Dependency("SubViewModel")>
        Public ReadOnly Property IsValid As Boolean
            Get
                ' A step whose action exists but whose sub view model reports invalid yields
                ' False, as does a step with no action at all.
                If Me.Target.Action Is Nothing OrElse Me.SubViewModel Is Nothing OrElse Me.SubViewModel.IsValid = False Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new ViewModel for the given target.
        ''' </summary>
        ''' <param name="NewTarget">The view's target.</param>
        Public Sub New(ByVal NewTarget As GamepadControl.KeyBinding.Actions.Button.MultiActionSubAction)
            MyBase.New(NewTarget)

            ' IsValid is re-announced whenever the target's Action changes. The Action handler
            ' registered next only reacts to later changes, so the constructor builds the first
            ' sub view model itself at its end.
            Me.AddExternalPropertyDependency("IsValid", Me.Target, "Action")

            ' Linking events
            Me.AddExternalPropertyChangedHandler(Me.Target, New String() {"Action"}, AddressOf Target_PropertyChanged)

            ' Updating the viewmodel
            Me.UpdateSubViewModel()
        End Sub

        ''' <summary>
        ''' Handles changes to the view pass-through properties.
        ''' </summary>
        ''' <param name="sender">The event sender.</param>
        ''' <param name="e">The events arguments.</param>
        Private Sub Target_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            ' Event cascading
            Select Case e.PropertyName
                Case "Action"
                    ' Updating the viewmodel
                    Me.UpdateSubViewModel()
            End Select
        End Sub

        Private Sub SubViewModel_ExtendedPropertyChanged(ByVal sender As Object, ByVal e As DrateVo.Wpf.ExtendedPropertyChangedEventArgs)
            ' Event cascading
            Select Case e.PropertyName
                ' The sub view model's validity is relayed so that bindings on this step see
                ' IsValid change even while SubViewModel stays the same.
                Case "IsValid"
                    ' When IsValid changes for the sub ViewModel, change it for the main ViewModel
                    Me.OnPropertyChanged("IsValid")
            End Select
        End Sub

        ''' <summary>
        ''' Updates the sub viewmodel according to the current action.
        ''' </summary>
        Private Sub UpdateSubViewModel()
            ' With no action there is nothing to configure, so SubViewModel is cleared and IsValid
            ' reads False.
            If Me.Target.Action Is Nothing Then
                Me.SubViewModel = Nothing
            Else
                ' GetViewModelFor looks up the sub view model for this action; classes such as
                ' RunProgramAction carry a ViewModelFor attribute naming the action type they
                ' serve.
                Me.SubViewModel = KeyBindingConfigurationDialogSubViewModel.GetViewModelFor(Me.Target.Action)
            End If
        End Sub
    End Class
End Namespace
