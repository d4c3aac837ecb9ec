Imports System.Runtime.InteropServices

Namespace Native.SendInput

Public Enum MouseButton
    Left
    Right
    Middle
End Enum

''' <summary>
''' The kind of an <see cref="Input"/> record.
''' </summary>
Public Enum Type As Integer
    Mouse = 0
    Keyboard = 1
End Enum

<Flags>
Public Enum KeyEventFlags As UInteger
    KeyUp = &H2
    Unicode = &H4
End Enum

<Flags>
Public Enum MouseEventFlags As UInteger
    MOVE = &H1
    LeftDown = &H2
    LeftUp = &H4
    RightDown = &H8
    RightUp = &H10
    MiddleDown = &H20
    MiddleUp = &H40
    WHEEL = &H800
    HWHEEL = &H1000
End Enum

''' <summary>
''' Win32's INPUT record.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure Input
    Public Type As Type
    Public Data As Data
End Structure

''' <summary>
''' The union of INPUT: the mouse or the keyboard record.
''' </summary>
<StructLayout(LayoutKind.Explicit)>
Public Structure Data
    <FieldOffset(0)> Public MouseInput As MouseInput
    <FieldOffset(0)> Public KeyboardInput As KeyboardInput
End Structure

''' <summary>
''' Win32's MOUSEINPUT.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure MouseInput
    Public dx As Integer
    Public dy As Integer
    Public mouseData As Integer
    Public dwFlags As MouseEventFlags
    Public time As UInteger
    Public dwExtraInfo As IntPtr
End Structure

''' <summary>
''' Win32's KEYBDINPUT.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure KeyboardInput
    Public VirtualKey As VirtualKey
    Public Scan As Short
    Public Flags As KeyEventFlags
    Public Time As UInteger
    Public ExtraInfo As IntPtr
End Structure

End Namespace
