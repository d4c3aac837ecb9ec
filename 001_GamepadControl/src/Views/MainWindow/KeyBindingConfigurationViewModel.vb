' Represents one key binding configuration in the main window list. Each command only raises an
' event carrying this instance, leaving removal, reordering and opening the editor to whatever
' handles those events.
Imports DrateVo.Wpf
Imports GamepadControl.KeyBinding.Configurations

Namespace Views.MainWindow
Public Class KeyBindingConfigurationViewModel
    Inherits ViewModelBase(Of KeyBindingConfiguration)

    Public Event Remove(Sender As KeyBindingConfigurationViewModel)
    Public ReadOnly Property RemoveCommand As DelegateCommand
        Get
            ' The Static command is created once per instance on first read, so bindings always
            ' get the same command object; the other three commands follow the same pattern.
            Static Command As New DelegateCommand(Sub() RaiseEvent Remove(Me))
            Return Command
        End Get
    End Property

    Public Event MoveUp(Sender As KeyBindingConfigurationViewModel)
    Public ReadOnly Property MoveUpCommand As DelegateCommand
        Get
            Static Command As New DelegateCommand(Sub() RaiseEvent MoveUp(Me))
            Return Command
        End Get
    End Property

    Public Event MoveDown(Sender As KeyBindingConfigurationViewModel)
    Public ReadOnly Property MoveDownCommand As DelegateCommand
        Get
            Static Command As New DelegateCommand(Sub() RaiseEvent MoveDown(Me))
            Return Command
        End Get
    End Property

    Public Event Edit(Sender As KeyBindingConfigurationViewModel)
    Public ReadOnly Property EditCommand As DelegateCommand
        Get
            Static Command As New DelegateCommand(Sub() RaiseEvent Edit(Me))
            Return Command
        End Get
    End Property

    Public Sub New(NewTarget As KeyBindingConfiguration)
        MyBase.New(NewTarget)
    End Sub

End Class
End Namespace
