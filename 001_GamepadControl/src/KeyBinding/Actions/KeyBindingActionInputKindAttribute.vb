' Marks an action class with the gamepad input kind it accepts, read by SubTypesOfInputKind.
Namespace KeyBinding.Actions
Public Class KeyBindingActionInputKindAttribute
    Inherits Attribute

    Public ReadOnly Property Kind As GamepadData.GamepadInputKind
    Public Sub New(NewKind As GamepadData.GamepadInputKind)
        Kind = NewKind
    End Sub
End Class
End Namespace
