' Turns per-poll button states into change events, kept per gamepad, so one action instance shared
' by several pads tracks each separately.
Imports GamepadControl.GamepadData
Imports DrateVo.Extensions

Namespace KeyBinding.Actions.Button
Public MustInherit Class ButtonKeyBindingActionBase
    Inherits KeyBindingAction

    Private ButtonDownStates As New Dictionary(Of Gamepad, Boolean)
    Public Sub UpdateIsButtonDown(IsButtonDown As Boolean, SenderGamepad As Gamepad)
        ' Repeated polls with an unchanged state stop here, so subclasses see only press and
        ' release edges.
        If ButtonDownStates.GetOrNew(SenderGamepad) = IsButtonDown Then Exit Sub
        ButtonDownStates(SenderGamepad) = IsButtonDown

        OnIsButtonDownChanged(IsButtonDown, SenderGamepad)
    End Sub

    Protected MustOverride Sub OnIsButtonDownChanged(IsButtonDown As Boolean, SenderGamepad As Gamepad)
End Class
End Namespace
