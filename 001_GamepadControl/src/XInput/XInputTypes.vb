Namespace XInput

''' <summary>
''' Four players in XInput's order; GamepadStateTests read PlayerIndex.Two from pad1.txt, so the
''' files count from zero.
''' </summary>
Public Enum PlayerIndex
    One
    Two
    Three
    Four
End Enum

Public Enum Button
    A
    B
    X
    Y
    LeftBumper
    RightBumper
    DPadUp
    DPadDown
    DPadLeft
    DPadRight
    Back
    Start
    LeftStickButton
    RightStickButton
End Enum

Public Enum Stick
    Left
    Right
End Enum

Public Enum Trigger
    Left
    Right
End Enum

''' <summary>
''' The state of a pad at one moment.
''' </summary>
Public Interface IGamepadState
    ''' <summary>
    ''' False when a player has no pad state to read, as for a missing pad file in
    ''' GamepadStateTests.
    ''' </summary>
    ReadOnly Property IsConnected As Boolean
    ReadOnly Property PacketNumber As Integer
    Function GetButtonIsDown(Button As Button) As Boolean
    ''' <summary>
    ''' Each axis is scaled past its own dead zone, so a raw 30000 gives 21400/24167.
    ''' </summary>
    Function GetStickValue(Stick As Stick) As Vector2D
    Function GetTriggerValue(Trigger As Trigger) As Double
End Interface

End Namespace
