' Wraps a key binding configuration in the generic ViewModelBase; the constructor only hands the
' given configuration to the base class.
Imports GamepadControl.KeyBinding.Configurations
Imports DrateVo.Wpf
Imports DrateVo.Wpf.Dependency

Namespace Views.KeyBindingConfigurationDialog
Public Class KeyBindingConfigurationViewModel
    Inherits ViewModelBase(Of KeyBindingConfiguration)

    Public Sub New(NewTarget As KeyBindingConfiguration)
        MyBase.New(NewTarget)
    End Sub
End Class
End Namespace
