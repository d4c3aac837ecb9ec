' Base for trigger actions, which receive each analog trigger reading together with its gamepad.
Namespace KeyBinding.Actions.Trigger
Public MustInherit Class TriggerKeyBindingAction
    Inherits KeyBindingAction

    Public MustOverride Sub UpdateTriggerValue(TriggerValue As Double, SenderGamepad As GamepadData.Gamepad)
End Class
End Namespace
