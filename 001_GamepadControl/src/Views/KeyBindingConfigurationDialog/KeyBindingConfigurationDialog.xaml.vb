' Edits one key binding configuration in a modal dialog. The window hands the configuration to its
' view model through SetEditedData, which builds a view-model collection over the configuration's
' Actions list. Each BoundAction in that list gets a BoundActionViewModel whose Remove and
' PropertyChanged events the view model subscribes to. CanCloseOk is re-raised whenever the item
' set changes or any item reports a new IsValid. The OK and Cancel handlers close the window with
' the matching DialogResult.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports GamepadControl.KeyBinding.Actions
Imports GamepadControl.KeyBinding.Configurations
Imports GamepadControl.Views.KeyBindingConfigurationDialog.ViewModels
Imports DrateVo.Wpf

Namespace Views.KeyBindingConfigurationDialog
	Partial Public Class KeyBindingConfigurationDialog

		Public ReadOnly Property EditedConfiguration As KeyBindingConfiguration
			Get
				Return Me._EditedConfiguration
			End Get
		End Property
		Private _EditedConfiguration As KeyBindingConfiguration

		Private ViewModel As KeyBindingConfigurationDialogViewModel

		Public Sub New()
			' Takes the first debug configuration as the edited one and the remaining ones as the
			' existing ones.
			Me.New(DebugData.DebugConfigurations.Skip(1), DebugData.DebugConfigurations(0))
		End Sub
		Public Sub New(
					NewExistingConfigurations As IEnumerable(Of KeyBindingConfiguration),
					NewEditedConfiguration As KeyBindingConfiguration
		)
			Me.InitializeComponent()
			' The same instance passed in is exposed through EditedConfiguration, so the caller
			' reads results from the object it supplied.
			Me._EditedConfiguration = NewEditedConfiguration
			' The view model comes from the DataContext assigned during InitializeComponent, so
			' this must run after it.
			Me.ViewModel = Me.DataContext
			Me.ViewModel.SetEditedData(NewExistingConfigurations, NewEditedConfiguration)
		End Sub

		Private Sub CloseOk(sender As Object, e As RoutedEventArgs)
			' Setting DialogResult is only allowed for a window opened with ShowDialog, which then
			' returns this value to the caller.
			Me.DialogResult = True
			Me.Close()
		End Sub
		Private Sub CloseCancel(sender As Object, e As RoutedEventArgs)
			Me.DialogResult = False
			Me.Close()
		End Sub
		Private Sub AddNewAction(sender As Object, e As RoutedEventArgs)
			' A new entry starts with input A and no action, so its view model reports IsValid
			' False and CanCloseOk turns False until an action type is chosen.
			Me.ViewModel.EditedConfiguration.Target.Actions.Add(
				New BoundAction() With
				{
					.Input = GamepadData.GamepadInput.A,
					.Action = Nothing
				}
			)
		End Sub
	End Class


	Public Class KeyBindingConfigurationDialogViewModel
		Inherits ViewModelBase

		Public Property ExistingConfigurations As IEnumerable(Of KeyBindingConfiguration) = Nothing
		Public Property EditedConfiguration As KeyBindingConfigurationViewModel
			Get
				Return Me._EditedConfiguration
			End Get
			Set(value As KeyBindingConfigurationViewModel)
				Me.ExtendedChangeIfDifferent(Me._EditedConfiguration, value, "EditedConfiguration")
			End Set
		End Property
		Private _EditedConfiguration As KeyBindingConfigurationViewModel = Nothing
		Public Property Actions As ViewModelCollection(Of BoundAction, BoundActionViewModel)
			Get
				Return Me._Actions
			End Get
			Set(value As ViewModelCollection(Of BoundAction, BoundActionViewModel))
				Dim OldValue = Me._Actions
				' Raises the extended notification only when the reference actually changed,
				' passing the previous collection along with the new one.
				If ChangeIfDifferent(Me._Actions, value) Then
					Me.OnExtendedPropertyChanged("Actions", OldValue, value)
				End If
			End Set
		End Property

		<Dependency("Actions")>
		Public ReadOnly Property CanCloseOk As Boolean
			Get
				' An empty collection passes because All is True when there are no items, and a
				' Nothing collection passes too.
				Return Me.Actions Is Nothing OrElse Me.Actions.ViewModels.All(Function(i) i.IsValid)
			End Get
		End Property

		''' <summary>
		''' Declared WithEvents so the Handles clauses below follow whichever collection is
		''' assigned; replacing it through the Actions setter moves all three handlers to the new
		''' instance.
		''' </summary>
		Private WithEvents _Actions As ViewModelCollection(Of BoundAction, BoundActionViewModel)

		Public Sub New()
			MyBase.New(True)
			' Fills the view model with debug data only in the designer; at run time the dialog
			' calls SetEditedData itself.
			If ViewModelBase.IsInDesignMode Then SetEditedData(DebugData.DebugConfigurations.Skip(1), DebugData.DebugConfigurations(0))
		End Sub

		Public Sub SetEditedData(
			NewExistingConfigurations As IEnumerable(Of KeyBindingConfiguration),
			NewEditedConfiguration As KeyBindingConfiguration)
			Me.ExistingConfigurations = NewExistingConfigurations
			' Must come before the Actions assignment, which reads
			' EditedConfiguration.Target.Actions.
			Me.EditedConfiguration = New KeyBindingConfigurationViewModel(NewEditedConfiguration)
			Me.Actions = New ViewModelCollection(Of BoundAction, BoundActionViewModel)(New ObservableCollectionSource(Of BoundAction)(Me.EditedConfiguration.Target.Actions))
			Me.Actions.SynchronizeWithList(Me.EditedConfiguration.Target.Actions)
		End Sub

		Private Sub Actions_ItemCreating(sender As Object, e As ViewModelCollectionItemCreatingEventArgs(Of BoundAction, BoundActionViewModel)) Handles _Actions.ItemCreating
			e.ViewModel = New BoundActionViewModel(e.Item)
			' Each item view model gets both handlers here and loses them in ItemDisposing, so a
			' discarded view model no longer raises Remove or CanCloseOk updates into this object.
			AddHandler e.ViewModel.Remove, AddressOf Action_Remove
			AddHandler e.ViewModel.PropertyChanged, AddressOf Actions_Item_PropertyChanged
		End Sub
		Private Sub Actions_ItemDisposing(sender As Object, e As ViewModelCollectionItemDisposingEventArgs(Of BoundAction, BoundActionViewModel)) Handles _Actions.ItemDisposing
			RemoveHandler e.ViewModel.Remove, AddressOf Action_Remove
			RemoveHandler e.ViewModel.PropertyChanged, AddressOf Actions_Item_PropertyChanged
		End Sub
		Private Sub Actions_ItemsChanged(sender As Object, e As EventArgs) Handles _Actions.ItemsChanged
			Me.OnPropertyChanged("CanCloseOk")
		End Sub

		Private Sub Action_Remove(Sender As BoundActionViewModel)
			' Removal happens only on Yes, and it takes the BoundAction out of the configuration's
			' own list rather than only out of the view-model collection.
			If MessageBox.Show("Soll diese Aktion wirklich gelöscht werden? Dies kann nur durch Abbrechen des Dialogs rückgängig gemacht werden", "Wirklich löschen?", MessageBoxButton.YesNo, MessageBoxImage.Exclamation) = MessageBoxResult.Yes Then
				Me.EditedConfiguration.Target.Actions.Remove(Sender.Target)
			End If
		End Sub
		Private Sub Actions_Item_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
			Select Case e.PropertyName
				Case "IsValid"
					' Only IsValid matters here; other item property changes leave CanCloseOk as
					' it is.
					Me.OnPropertyChanged("CanCloseOk")
			End Select
		End Sub
	End Class


End Namespace
