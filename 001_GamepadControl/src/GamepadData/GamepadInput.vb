Namespace GamepadData

''' <summary>
''' The kind decides which action types a binding on the input offers. EditorTests show stick inputs
''' offering the mouse-move and wheel actions, trigger inputs only DebugTriggerAction, and buttons
''' the seven button actions.
''' </summary>
Public Enum GamepadInputKind
    Button
    Stick
    Trigger
End Enum

''' <summary>
''' Every input of a pad that an action can be bound to, with its kind and the XInput part it reads.
''' </summary>
Public Enum GamepadInput
    ''' <summary>
    ''' Each member carries two attributes: its kind, and the XInput button, stick or trigger whose
    ''' value drives it. SettingsFile writes the member name into the Input attribute, so renaming a
    ''' member stops saved bindings from loading.
    ''' </summary>
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.A)> A
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.B)> B
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.X)> X
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.Y)> Y
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.LeftBumper)> LeftBumper
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.RightBumper)> RightBumper
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.DPadUp)> DPadUp
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.DPadDown)> DPadDown
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.DPadLeft)> DPadLeft
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.DPadRight)> DPadRight
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.Back)> Back
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.Start)> Start
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.LeftStickButton)> LeftStickButton
    <GamepadInputKind(GamepadInputKind.Button), XInputButton(XInput.Button.RightStickButton)> RightStickButton
    ''' <summary>
    ''' Stick members read a two-axis Vector2D rather than a pressed flag.
    ''' </summary>
    <GamepadInputKind(GamepadInputKind.Stick), XInputStick(XInput.Stick.Left)> LeftStick
    <GamepadInputKind(GamepadInputKind.Stick), XInputStick(XInput.Stick.Right)> RightStick
    ''' <summary>
    ''' Trigger members read a single Double.
    ''' </summary>
    <GamepadInputKind(GamepadInputKind.Trigger), XInputTrigger(XInput.Trigger.Left)> LeftTrigger
    <GamepadInputKind(GamepadInputKind.Trigger), XInputTrigger(XInput.Trigger.Right)> RightTrigger
End Enum

''' <summary>
''' Each player maps to the XInput player index at the same position, so PlayerNumber.Two reads the
''' pad that XInput numbers Two.
''' </summary>
Public Enum PlayerNumber
    <XInputPlayerIndex(XInput.PlayerIndex.One)> One
    <XInputPlayerIndex(XInput.PlayerIndex.Two)> Two
    <XInputPlayerIndex(XInput.PlayerIndex.Three)> Three
    <XInputPlayerIndex(XInput.PlayerIndex.Four)> Four
End Enum

End Namespace
