' Bit flags for mouse button presses and releases, which combine with Or; for example, LeftDown Or
' LeftUp gives 6.
Namespace WinApi

    ''' <summary>
    ''' Mouse button actions.
    ''' </summary>
    <Flags>
    Public Enum MouseAction As Integer
        None = 0
        LeftDown = 2
        LeftUp = 4
        RightDown = 8
        RightUp = 16
        MiddleDown = 32
        MiddleUp = 64
    End Enum

End Namespace
