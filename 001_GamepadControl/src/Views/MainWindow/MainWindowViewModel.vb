' Holds the main window's view-model state: two wrapped model collections (key-binding
' configurations and gamepads) and the selected item of each. The wrappers raise ItemCreating and
' ItemDisposing for each item. The handlers here supply the matching view model, and for
' configurations they connect its Remove, MoveUp, MoveDown and Edit events to this class's events
' of the same purpose, so a listener subscribes once here instead of on every item. Outside design
' mode both collections stay Nothing until a caller assigns them through the properties. In design
' mode the constructor fills both from debug data.
Imports System.Collections.ObjectModel
Imports DrateVo.Extensions
Imports DrateVo.Wpf

Namespace Views.MainWindow
Friend Class MainWindowViewModel
    Inherits ViewModelBase
    Private m_SelectedConfiguration As KeyBindingConfigurationViewModel = Nothing
    Private m_SelectedGamepad As GamepadViewModel = Nothing

#Region "Commands"

    Public Event OpenDebugWindow()

#Region "OpenDebugWindowCommand"
    Public ReadOnly Property OpenDebugWindowCommand() As DelegateCommand
        Get
            ' A VB Static local in an instance property is kept per instance, so each view model
            ' builds its command once on first read and returns the same object afterwards.
            Static Command As New DelegateCommand(Sub() RaiseEvent OpenDebugWindow())
            Return Command
        End Get
    End Property
#End Region


#End Region


#Region "Configurations"
    Public Event ConfigurationRemove(ByVal Configuration As KeyBindingConfigurationViewModel)
    Protected Overridable Sub OnConfigurationRemove(ByVal Configuration As KeyBindingConfigurationViewModel)
        RaiseEvent ConfigurationRemove(Configuration)
    End Sub
    Public Event ConfigurationMoveUp(ByVal Configuration As KeyBindingConfigurationViewModel)
    Protected Overridable Sub OnConfigurationMoveUp(ByVal Configuration As KeyBindingConfigurationViewModel)
        RaiseEvent ConfigurationMoveUp(Configuration)
    End Sub
    Public Event ConfigurationMoveDown(ByVal Configuration As KeyBindingConfigurationViewModel)
    Protected Overridable Sub OnConfigurationMoveDown(ByVal Configuration As KeyBindingConfigurationViewModel)
        RaiseEvent ConfigurationMoveDown(Configuration)
    End Sub
    Public Event ConfigurationEdit(ByVal Configuration As KeyBindingConfigurationViewModel)
    Protected Overridable Sub OnConfigurationEdit(ByVal Configuration As KeyBindingConfigurationViewModel)
        RaiseEvent ConfigurationEdit(Configuration)
    End Sub

    ''' <summary>
    ''' WithEvents lets the Handles clauses below follow whatever collection is assigned here,
    ''' including one replaced through the property setter.
    ''' </summary>
    WithEvents _Configurations As ViewModelCollection(Of GamepadControl.KeyBinding.Configurations.KeyBindingConfiguration, KeyBindingConfigurationViewModel)
    Public Property Configurations As ViewModelCollection(Of GamepadControl.KeyBinding.Configurations.KeyBindingConfiguration, KeyBindingConfigurationViewModel)
        Get
            Return _Configurations
        End Get
        Set(ByVal value As ViewModelCollection(Of GamepadControl.KeyBinding.Configurations.KeyBindingConfiguration, KeyBindingConfigurationViewModel))
            ' The old reference is captured first because ChangeIfDifferent overwrites the field
            ' by reference; the extended notification is raised only when it reports a real
            ' change.
            Dim OldValue = _Configurations
            If DrateVo.Wpf.NotifyPropertyChanged.ChangeIfDifferent(_Configurations, value) Then
                OnExtendedPropertyChanged("Configurations", OldValue, value)
            End If
        End Set
    End Property
    Private Sub Configurations_ItemCreating(ByVal sender As Object, ByVal e As ViewModelCollectionItemCreatingEventArgs(Of GamepadControl.KeyBinding.Configurations.KeyBindingConfiguration, KeyBindingConfigurationViewModel)) Handles _Configurations.ItemCreating
        ' Each configuration view model is built from its model item here, and its item events are
        ' forwarded through the overridable On methods so a subclass can intercept them.
        e.ViewModel = New KeyBindingConfigurationViewModel(e.Item)
        AddHandler e.ViewModel.Remove, AddressOf OnConfigurationRemove
        AddHandler e.ViewModel.MoveUp, AddressOf OnConfigurationMoveUp
        AddHandler e.ViewModel.MoveDown, AddressOf OnConfigurationMoveDown
        AddHandler e.ViewModel.Edit, AddressOf OnConfigurationEdit
    End Sub
    Private Sub Configurations_ItemDisposing(ByVal sender As Object, ByVal e As ViewModelCollectionItemDisposingEventArgs(Of GamepadControl.KeyBinding.Configurations.KeyBindingConfiguration, KeyBindingConfigurationViewModel)) Handles _Configurations.ItemDisposing
        ' Detaches exactly the four handlers attached in ItemCreating, so a disposed item no
        ' longer raises this class's configuration events.
        RemoveHandler e.ViewModel.Remove, AddressOf OnConfigurationRemove
        RemoveHandler e.ViewModel.MoveUp, AddressOf OnConfigurationMoveUp
        RemoveHandler e.ViewModel.MoveDown, AddressOf OnConfigurationMoveDown
        RemoveHandler e.ViewModel.Edit, AddressOf OnConfigurationEdit
    End Sub

    ''' <summary>
    ''' Builds a new projection of each configuration view model to its Target on every read, and
    ''' needs Configurations to be set. The attribute ties this property to Configurations.
    ''' </summary>
    <Dependency("Configurations")> _
    Public ReadOnly Property Configurations_ViewModels_Targets() As ObservableSelectorCollection(Of KeyBindingConfigurationViewModel, ReadOnlyObservableCollection(Of KeyBindingConfigurationViewModel), GamepadControl.KeyBinding.Configurations.KeyBindingConfiguration)
        Get
            Return New ObservableSelectorCollection(Of KeyBindingConfigurationViewModel, ReadOnlyObservableCollection(Of KeyBindingConfigurationViewModel), GamepadControl.KeyBinding.Configurations.KeyBindingConfiguration)(Configurations.ViewModels, Function(vm) vm.Target)
        End Get
    End Property

    Public Property SelectedConfiguration As KeyBindingConfigurationViewModel
        Get
            Return m_SelectedConfiguration
        End Get
        Set(ByVal Value As KeyBindingConfigurationViewModel)
            MyBase.ExtendedChangeIfDifferent(m_SelectedConfiguration, Value, "SelectedConfiguration")
        End Set
    End Property

#End Region


    WithEvents _Gamepads As ViewModelCollection(Of GamepadControl.GamepadData.Gamepad, GamepadViewModel)
    Public Property Gamepads As ViewModelCollection(Of GamepadControl.GamepadData.Gamepad, GamepadViewModel)
        Get
            Return _Gamepads
        End Get
        Set(ByVal value As ViewModelCollection(Of GamepadControl.GamepadData.Gamepad, GamepadViewModel))
            Dim OldValue = _Gamepads
            If DrateVo.Wpf.NotifyPropertyChanged.ChangeIfDifferent(_Gamepads, value) Then
                OnExtendedPropertyChanged("Gamepads", OldValue, value)
            End If
        End Set
    End Property
    Private Sub Gamepads_ItemCreating(ByVal sender As Object, ByVal e As ViewModelCollectionItemCreatingEventArgs(Of GamepadControl.GamepadData.Gamepad, GamepadViewModel)) Handles _Gamepads.ItemCreating
        ' Gamepad view models expose no events here, so creation only wraps the model and
        ' disposing has nothing to detach.
        e.ViewModel = New GamepadViewModel(e.Item)
    End Sub
    Private Sub Gamepads_ItemDisposing(ByVal sender As Object, ByVal e As ViewModelCollectionItemDisposingEventArgs(Of GamepadControl.GamepadData.Gamepad, GamepadViewModel)) Handles _Gamepads.ItemDisposing
    End Sub

    Public Property SelectedGamepad As GamepadViewModel
        Get
            Return m_SelectedGamepad
        End Get
        Set(ByVal Value As GamepadViewModel)
            MyBase.ExtendedChangeIfDifferent(m_SelectedGamepad, Value, "SelectedGamepad")
        End Set
    End Property


    Public Sub New()
        MyBase.New(True)

        ' The wrapper is built around the still empty collection and the debug items are added
        ' afterwards. FindViewModel then looks up the view model for the first item, which needs
        ' at least one debug configuration and one debug gamepad, or indexing item 0 fails.
        If IsInDesignMode Then
            Dim ObservableCollection As New ObservableCollection(Of GamepadControl.KeyBinding.Configurations.KeyBindingConfiguration)
            _Configurations = New ViewModelCollection(Of GamepadControl.KeyBinding.Configurations.KeyBindingConfiguration, KeyBindingConfigurationViewModel)(New ObservableCollectionSource(Of GamepadControl.KeyBinding.Configurations.KeyBindingConfiguration)(ObservableCollection))
            ObservableCollection.AddRange(DebugData.DebugConfigurations)
            SelectedConfiguration = Configurations.FindViewModel(ObservableCollection(0))

            Dim ObservableCollection_Gamepads As New ObservableCollection(Of GamepadControl.GamepadData.Gamepad)
            _Gamepads = New ViewModelCollection(Of GamepadControl.GamepadData.Gamepad, GamepadViewModel)(New ObservableCollectionSource(Of GamepadControl.GamepadData.Gamepad)(ObservableCollection_Gamepads))
            ObservableCollection_Gamepads.AddRange(DebugData.DebugGamepads)
            SelectedGamepad = Gamepads.FindViewModel(ObservableCollection_Gamepads(0))
        End If
    End Sub
End Class
End Namespace
