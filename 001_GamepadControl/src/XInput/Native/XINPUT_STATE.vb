Imports System.Runtime.InteropServices

Namespace XInput.Native

''' <summary>
''' XInput's XINPUT_STATE with its XINPUT_GAMEPAD, as the native call fills it.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure XINPUT_STATE
    Public PacketNumber As UInt32
    Public Buttons As UShort
    Public LeftTrigger As Byte
    Public RightTrigger As Byte
    Public LeftStickX As Int16
    Public LeftStickY As Int16
    Public RightStickX As Int16
    Public RightStickY As Int16
End Structure

''' <summary>
''' The bits of XINPUT_GAMEPAD.wButtons.
''' </summary>
<Flags>
Public Enum ButtonStateBits As UShort
    DPad_Up = &H1
    DPad_Down = &H2
    DPad_Left = &H4
    DPad_Right = &H8
    Start = &H10
    Back = &H20
    Left_Thumb = &H40
    Right_Thumb = &H80
    Left_Shoulder = &H100
    Right_Shoulder = &H200
    A = &H1000
    B = &H2000
    X = &H4000
    Y = &H8000
End Enum

End Namespace
