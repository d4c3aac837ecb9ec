Imports DrateVo
Imports System.ComponentModel

Namespace XInput.Native
    ''' <summary>
    ''' An adapter that provides the Xna.Framework-like GamepadState API on top of the XInput native API.
    ''' </summary>
    Public Structure NativeGamepadState
        Implements IGamepadState

#Region "XInput interop"
        ' Native dll entry point that fetchs gamepad state:
        Private Declare Function XInputGetState Lib "XInput9_1_0.dll" (ByVal UserIndex As UInt32,
                                                                       ByRef State As XINPUT_STATE) As UInt32
#End Region

        ' Thresholds for analog sticks and triggers, as defined by XInput docs here:
        ' http://msdn.microsoft.com/en-us/library/windows/desktop/microsoft.directx_sdk.reference.xinput_gamepad(v=vs.85).aspx
        ' When deadzone logic is used, all axes of each stick *together* form a square area on which the deadzone applies. It is NOT radial, despite what MS says!
        Private Const StickDeadzone As Integer = 8600
        ''' <summary>
        ''' Triggers are Byte values from 0 to 255. At raw 142 the output is (142 - 30) / (255 -
        ''' 30), about 0.50.
        ''' </summary>
        Private Const TriggerDeadzone As Integer = 30

        ''' <summary>The raw native XInput State object.</summary>
        Public ReadOnly Property State As XINPUT_STATE
            <System.Diagnostics.DebuggerStepThrough>
            Get
                Return _State
            End Get
        End Property
        Private _State As XINPUT_STATE

        ''' <summary>Whether the device associated with this State object is currently connected.</summary>
        Public ReadOnly Property IsConnected As Boolean Implements IGamepadState.IsConnected
            <System.Diagnostics.DebuggerStepThrough>
            Get
                Return _IsConnected
            End Get
        End Property
        Private _IsConnected As Boolean

        Public ReadOnly Property PacketNumber As Integer Implements IGamepadState.PacketNumber
            Get
                ' A plain CInt would throw OverflowException once the packet number passes
                ' Int32.MaxValue, so the value goes through IntUnion instead.
                Dim Union As New IntUnion
                Union.Value_UInt32_0 = Me.State.PacketNumber
                Return Union.Value_Int32_0
            End Get
        End Property

        ''' <summary>
        ''' Create a new NativeGamepadState from an existing native XInput state.
        ''' </summary>
        Public Sub New(ByVal NewState As XINPUT_STATE, ByVal NewIsConnected As Boolean)
            _State = NewState
            _IsConnected = NewIsConnected
        End Sub

        Private Shared ReadOnly XnaButtons As New Dictionary(Of Button, ButtonStateBits) From {
            {XInput.Button.A, ButtonStateBits.A},
            {XInput.Button.B, ButtonStateBits.B},
            {XInput.Button.X, ButtonStateBits.X},
            {XInput.Button.Y, ButtonStateBits.Y},
            {XInput.Button.LeftBumper, ButtonStateBits.Left_Shoulder},
            {XInput.Button.RightBumper, ButtonStateBits.Right_Shoulder},
            {XInput.Button.DPadUp, ButtonStateBits.DPad_Up},
            {XInput.Button.DPadDown, ButtonStateBits.DPad_Down},
            {XInput.Button.DPadLeft, ButtonStateBits.DPad_Left},
            {XInput.Button.DPadRight, ButtonStateBits.DPad_Right},
            {XInput.Button.Back, ButtonStateBits.Back},
            {XInput.Button.Start, ButtonStateBits.Start},
            {XInput.Button.LeftStickButton, ButtonStateBits.Left_Thumb},
            {XInput.Button.RightStickButton, ButtonStateBits.Right_Thumb}
        }

        Public Function GetButtonIsDown(ByVal Button As XInput.Button) As Boolean Implements IGamepadState.GetButtonIsDown
            ' Buttons missing from XnaButtons throw KeyNotFoundException. Only the listed fourteen
            ' are mapped.
            Return (Me.State.Buttons And XnaButtons.Item(Button)) <> 0
        End Function

        Public Function GetStickValue(ByVal Stick As XInput.Stick) As Vector2D Implements IGamepadState.GetStickValue
            Dim RawX As Int16
            Dim RawY As Int16
            Select Case Stick
                Case XInput.Stick.Left
                    RawX = Me.State.LeftStickX
                    RawY = Me.State.LeftStickY
                Case XInput.Stick.Right
                    RawX = Me.State.RightStickX
                    RawY = Me.State.RightStickY

                Case Else
                    ' A Stick value other than Left or Right throws.
                    Throw New NopeException
            End Select

            ' Each axis is zeroed separately. X at 8000 with Y at 30000 gives X = 0 and Y = (30000
            ' - 8600) / (32767 - 8600), about 0.89.
            Dim AdjustedX = ApplyDeadzone(RawX, Int16.MaxValue, NativeGamepadState.StickDeadzone)
            Dim AdjustedY = ApplyDeadzone(RawY, Int16.MaxValue, NativeGamepadState.StickDeadzone)

            Return New Vector2D(AdjustedX, AdjustedY)
        End Function

        ''' <summary>
        ''' Values below Deadzone become 0. Values above it are rescaled so the output starts at 0
        ''' at the deadzone edge instead of jumping. Example: stick 20683 gives (20683 - 8600) /
        ''' (32767 - 8600), about 0.50. Maximum gives exactly 1.
        ''' </summary>
        Private Shared Function ApplyDeadzone(ByVal RawValue As Double,
                                              ByVal Maximum As Double, ByVal Deadzone As Double) As Double
            Dim Magnitude = Math.Abs(RawValue)
            If (Magnitude < Deadzone) Then
                Return 0
            Else
                Return Math.Sign(RawValue) * (Magnitude - Deadzone) / (Maximum - Deadzone)
            End If
        End Function

        Public Function GetTriggerValue(ByVal Trigger As XInput.Trigger) As Double Implements IGamepadState.GetTriggerValue
            Dim RawValue As Byte
            Select Case Trigger
                Case XInput.Trigger.Left
                    RawValue = Me.State.LeftTrigger
                Case XInput.Trigger.Right
                    RawValue = Me.State.RightTrigger
                Case Else
                    Throw New NopeException
            End Select

            Return ApplyDeadzone(RawValue, Byte.MaxValue, NativeGamepadState.TriggerDeadzone)
        End Function

        ''' <summary>
        ''' A map of Xna PlayerIndex values to native XInput PlayerIndex values.
        ''' </summary>
        Private Shared ReadOnly XnaPlayerIndices As New Dictionary(Of XInput.PlayerIndex, UInt32) From {
            {XInput.PlayerIndex.One, 0},
            {XInput.PlayerIndex.Two, 1},
            {XInput.PlayerIndex.Three, 2},
            {XInput.PlayerIndex.Four, 3}
        }

        ' The native Xna GetState() has no return value, so we don't need to check it. Instead,
        ' the Xna GamepadState object has the IsConnected property. However, the native XInput
        ' method has a return value (see below).

        ''' <summary>
        ''' Fetch the current state of the specified gamepad.
        ''' </summary>
        Public Shared Function GetState(ByVal PlayerIndex As XInput.PlayerIndex) As NativeGamepadState
            ' Fetch the raw state from XInput using interop. Note that we are fetching one XInput State struct
            ' in unmanaged code, and then copying that state blob into an XInputState struct. the State object
            ' passed to us in unmanaged code as a reference, but C# doesn't help us pretend we are just passing a 
            ' reference to something in managed code. We have to allocate our own XInputState and then explicitly transfer 
            ' its *value* to the interop function parameter. This creates a copy (again, similar to passing a reference).
            Dim RawState As New XINPUT_STATE
            ' Player indices outside One to Four throw KeyNotFoundException before XInput is
            ' called. RawState is passed ByRef for the native call to fill.
            Dim ErrorCode = XInputGetState(NativeGamepadState.XnaPlayerIndices(PlayerIndex), RawState)

            ' Aggregate all possible return values. XInput native API has no enum type for them, so we have to
            ' specify the raw constants here.
            Select Case ErrorCode
                Case 0      ' ERROR_SUCCESS
                    Return New NativeGamepadState(RawState, True)
                Case 1167   ' ERROR_DEVICE_NOT_CONNECTED
                    ' Disconnection is a normal result here, not an error. Callers have to check
                    ' IsConnected.
                    Return New NativeGamepadState(RawState, False)

                Case Else
                    ' Any other XInput result surfaces as a Win32Exception carrying that code.
                    Dim Union As New IntUnion
                    Union.Value_UInt32_0 = ErrorCode
                    Throw New Win32Exception(Union.Value_Int32_0)
            End Select
        End Function
    End Structure
End Namespace
