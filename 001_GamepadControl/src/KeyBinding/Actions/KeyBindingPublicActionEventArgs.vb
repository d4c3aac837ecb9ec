' Carries which gamepad caused a public action and which action raised it; wrapper classes pass it
' on unchanged, with themselves as sender.
Namespace KeyBinding.Actions
Public Class KeyBindingPublicActionEventArgs
    Inherits EventArgs

    Public ReadOnly Property SenderGamepad As GamepadData.Gamepad
    Public ReadOnly Property SenderAction As KeyBindingAction
    Public Sub New(NewSenderGamepad As GamepadData.Gamepad, NewSenderAction As KeyBindingAction)
        SenderGamepad = NewSenderGamepad
        SenderAction = NewSenderAction
    End Sub

End Class
End Namespace
