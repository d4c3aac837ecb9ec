Namespace GamepadData

''' <summary>
''' Takes over a pad's state for a while, in place of its configuration (e.g. the multi-action selector).
''' </summary>
Public Interface ITemporaryGamepadStateInterceptor
    Sub Intercept(SenderGamepad As Gamepad, State As XInput.IGamepadState)
End Interface

End Namespace
