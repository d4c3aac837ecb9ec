Namespace KeyBinding.Actions

''' <summary>
''' An action that follows a stick's value and acts continuously, on every tick of the timer.
''' </summary>
Public Interface IContinuousAction
    Sub UpdateStickValue(StickValue As Vector2D, SenderGamepad As GamepadData.Gamepad)
    Sub ApplyAction(SenderGamepad As GamepadData.Gamepad, TimePassed As Double)
End Interface

End Namespace
