' Implements IGamepadState with fixed answers: not connected, packet number 0, no button down, a
' parameterless Vector2D for each stick and 0 for each trigger. GetState ignores the player index
' and returns a new default instance. Code written against IGamepadState can therefore run without
' reading any controller.
Imports System.Runtime.InteropServices

Namespace XInput.Xna
''' <summary>
''' An XNA-like GamepadState stand-in that always reports a disconnected, idle gamepad.
''' This version lets us use this library on systems without Xna.
''' </summary>
Public Structure XnaGamepadStateAdapter
    Implements IGamepadState

    Public ReadOnly Property IsConnected As Boolean Implements IGamepadState.IsConnected
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property PacketNumber As Integer Implements IGamepadState.PacketNumber
        Get
            Return 0
        End Get
    End Property

    Public Function GetButtonIsDown(ByVal Button As XInput.Button) As Boolean Implements IGamepadState.GetButtonIsDown
        Return False
    End Function

    Public Function GetStickValue(ByVal Stick As XInput.Stick) As Vector2D Implements IGamepadState.GetStickValue
        Return New Vector2D
    End Function

    Public Function GetTriggerValue(ByVal Trigger As XInput.Trigger) As Double Implements IGamepadState.GetTriggerValue
        Return 0
    End Function

    ''' <summary>
    ''' PlayerIndex is not read, so every player gets the same idle state.
    ''' </summary>
    Public Shared Function GetState(ByVal PlayerIndex As XInput.PlayerIndex) As XnaGamepadStateAdapter
        Return New XnaGamepadStateAdapter
    End Function

    Public Shared Sub DoLoadTest()

    End Sub
End Structure
End Namespace
