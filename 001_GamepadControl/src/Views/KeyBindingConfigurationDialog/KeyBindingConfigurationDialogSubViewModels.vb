' Supplies the per-action view model used in the key binding dialog, along with the template
' selector that renders each action's settings. BoundActionViewModel wraps one BoundAction and
' offers the action types that fit its input kind. It replaces the action when a different type is
' picked and keeps a SubViewModel built for the current action. Its IsValid combines the action's
' presence with the sub view model's own IsValid and is re-raised when either changes.
Imports System.ComponentModel
Imports GamepadControl.Views.KeyBindingConfigurationDialog.ViewModels
Imports System.Windows
Imports CM = GamepadControl.KeyBinding.Configurations
Imports CA = GamepadControl.KeyBinding.Actions
Imports GamepadControl.KeyBinding.Actions
Imports GamepadControl.GamepadData
Imports GamepadControl.Helper
Imports GamepadControl.Views.KeyBindingConfigurationDialog
Imports DrateVo.Extensions
Imports DrateVo.Wpf

Namespace Views.KeyBindingConfigurationDialog
	Public Class BoundActionListContentTemplateSelector
		Inherits Controls.DataTemplateSelector

		Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
			If TypeOf item Is KeyBindingConfigurationDialogSubViewModel Then
				' The resource key is built from the last segment of the item type's namespace
				' plus its type name; for example, a type Foo in namespace A.Settings looks up
				' "KeyBindingConfigurationDialog_KeyBindingDataTemplate_Settings_Foo".
				' TryFindResource returns Nothing when no such resource exists.
				Return DirectCast(container, FrameworkElement).TryFindResource(String.Format("KeyBindingConfigurationDialog_KeyBindingDataTemplate_{0}_{1}", item.GetType().Namespace.Split("."c).Last(), item.GetType().Name))
			End If
			Return MyBase.SelectTemplate(item, container)
		End Function
	End Class

	'View Model for the whole Configuration for a boundAction
	Public Class BoundActionViewModel
		Inherits ViewModelBase(Of CM.BoundAction)

		Public Delegate Sub RemoveEventHandler(Sender As BoundActionViewModel)
		Public Event Remove As RemoveEventHandler
		Public ReadOnly Property RemoveCommand As DelegateCommand
			Get
				' A Static local inside an instance property is kept per instance, so each view
				' model creates its command once and returns the same one on every read.
				Static Command As New DelegateCommand(Sub() RaiseEvent Remove(Me))
				Return Command
			End Get
		End Property


		Public ReadOnly Property AvailableActionTypes As IEnumerable(Of Type)
			Get
				' The list depends on the GamepadInputKindAttribute on the Input enum field; the
				' constructor makes this property notify again whenever Input changes.
				Return KeyBindingAction.SubTypesOfInputKind(Me.Target.Input.GetFieldAttribute(Of GamepadInputKindAttribute)().Kind)
			End Get
		End Property

		Public Property SelectedActionType As Type
			Get
				If Me.Target.Action Is Nothing Then Return Nothing
				Return Me.Target.Action.GetType()
			End Get
			Set(value As Type)
				If value Is Nothing Then
					Me.Target.Action = Nothing
				ElseIf Me.Target.Action?.GetType() IsNot value Then
					Me.Target.Action = value.RunDefaultConstructor(Of KeyBindingAction)()
				End If
			End Set
		End Property

		Private _SubViewModel As KeyBindingConfigurationDialogSubViewModel = Nothing
		Public Property SubViewModel As KeyBindingConfigurationDialogSubViewModel
			Get
				Return Me._SubViewModel
			End Get
			Private Set(value As KeyBindingConfigurationDialogSubViewModel)
				' Moves the PropertyChanged subscription from the old sub view model to the new
				' one, so only the current one can forward IsValid.
				If Me._SubViewModel IsNot value Then
					Dim OldValue = Me._SubViewModel
					If Me._SubViewModel IsNot Nothing
						RemoveHandler Me._SubViewModel.PropertyChanged, AddressOf SubViewModel_PropertyChanged
					End If
					Me._SubViewModel = value
					If Me._SubViewModel IsNot Nothing
						AddHandler Me._SubViewModel.PropertyChanged, AddressOf SubViewModel_PropertyChanged
					End If
					Me.OnExtendedPropertyChanged("SubViewModel", OldValue, value)
				End If
			End Set
		End Property

		<Dependency("SubViewModel")>
		Public ReadOnly Property IsValid As Boolean
			Get
				' False while no action is chosen or no sub view model exists for it.
				Return Me.Target.Action IsNot Nothing AndAlso Me.SubViewModel IsNot Nothing AndAlso Me.SubViewModel.IsValid
			End Get
		End Property

		Public Sub New(NewTarget As CM.BoundAction)
			MyBase.New(NewTarget)
			Me.AddExternalPropertyDependency("AvailableActionTypes", Me.Target, "Input")
			Me.AddExternalPropertyDependency("IsValid", Me.Target, "Action")

			' Action changes rebuild the sub view model, while the dependency registered just
			' above re-raises IsValid for the same change.
			Me.AddExternalPropertyChangedHandler(Me.Target, {"Action"}, AddressOf Target_PropertyChanged)
			' Builds the initial sub view model for an action that is already present when the
			' wrapper is created.
			UpdateSubViewModel()
		End Sub

		Private Sub Target_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
			Select Case e.PropertyName
				Case "Action"
					UpdateSubViewModel()
			End Select
		End Sub
		Private Sub SubViewModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
			Select Case e.PropertyName
				Case "IsValid"
					Me.OnPropertyChanged("IsValid")
			End Select
		End Sub

		Private Sub UpdateSubViewModel()
			If Me.Target.Action Is Nothing Then
				' With no action there is no sub view model, which keeps IsValid False.
				Me.SubViewModel = Nothing
			Else
				Me.SubViewModel = KeyBindingConfigurationDialogSubViewModel.GetViewModelFor(Me.Target.Action)
			End If
		End Sub
	End Class
End Namespace
