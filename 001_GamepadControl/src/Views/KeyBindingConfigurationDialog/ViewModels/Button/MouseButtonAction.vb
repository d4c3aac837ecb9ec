Imports GamepadControl.Commands
Imports GamepadControl.KeyBinding.Configurations
Imports DrateVo.Windows
Imports DrateVo.Wpf
Imports DrateVo.Wpf.Dependency

Namespace Views.KeyBindingConfigurationDialog.ViewModels.Button
''' <summary>
''' Wraps a mouse button action as the key binding dialog's view model for that action type, as the
''' ViewModelFor attribute registers. The constructor hands the action to the base view model and
''' keeps it as a typed field for CastedTarget.
''' </summary>
<ViewModelFor(GetType(GamepadControl.KeyBinding.Actions.Button.MouseButtonAction))> _
Public Class MouseButtonAction
    Inherits KeyBindingConfigurationDialogSubViewModel

    ''' <summary>
    ''' Set only in the constructor, to the same object passed to the base constructor.
    ''' </summary>
    Private _CastedTarget As GamepadControl.KeyBinding.Actions.Button.MouseButtonAction

    ''' <summary>
    ''' A mouse button action has no free-form input, so it is always valid.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            Return True
        End Get
    End Property

#Region "DependencyProperty : CastedTarget"
    ''' <summary>
    ''' Gives typed access to the action without casting the base target.
    ''' </summary>
    Public ReadOnly Property CastedTarget As GamepadControl.KeyBinding.Actions.Button.MouseButtonAction
        Get
            Return _CastedTarget
        End Get
    End Property
#End Region

    Public Sub New(NewTarget As GamepadControl.KeyBinding.Actions.Button.MouseButtonAction)
        MyBase.New(NewTarget)
        _CastedTarget = NewTarget
    End Sub

End Class
End Namespace
