Namespace XInput
    ''' <summary>
    ''' High-level access to gamepads.
    ''' </summary>
    Public Class Gamepad
        ''' <summary>
        ''' Fetch the current state for the specified gamepad.
        ''' </summary>
        Public Shared Function GetState(ByVal PlayerIndex As PlayerIndex) As IGamepadState
            ' Always reads through XInput. A disconnected pad comes back with IsConnected False
            ' instead of throwing.
            Return Native.NativeGamepadState.GetState(PlayerIndex)
        End Function
    End Class
End Namespace
