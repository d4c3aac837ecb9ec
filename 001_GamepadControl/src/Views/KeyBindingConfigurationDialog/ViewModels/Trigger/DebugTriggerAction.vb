' Editor for the debug trigger action, which has no settings to check, so it reports itself as
' always valid.
Imports DrateVo.Wpf
Imports GamepadControl.KeyBinding.Actions.Trigger

Namespace Views.KeyBindingConfigurationDialog.ViewModels.Trigger
<ViewModelFor(GetType(GamepadControl.KeyBinding.Actions.Trigger.DebugTriggerAction))>
Public Class DebugTriggerAction
    Inherits KeyBindingConfigurationDialogSubViewModel

    Private _CastedTarget As GamepadControl.KeyBinding.Actions.Trigger.DebugTriggerAction

    ''' <summary>
    ''' Constant True, so choosing this action never makes the dialog invalid.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            Return True
        End Get
    End Property

    Public Sub New(NewTarget As GamepadControl.KeyBinding.Actions.Trigger.DebugTriggerAction)
        MyBase.New(NewTarget)
        _CastedTarget = NewTarget
    End Sub

    ''' <summary>
    ''' Gives bindings the target under its concrete type rather than as KeyBindingAction.
    ''' </summary>
    Public ReadOnly Property CastedTarget As GamepadControl.KeyBinding.Actions.Trigger.DebugTriggerAction
        Get
            Return _CastedTarget
        End Get
    End Property
End Class
End Namespace
