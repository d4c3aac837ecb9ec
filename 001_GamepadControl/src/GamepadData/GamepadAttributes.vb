' Attributes placed on enum fields to map application values to XInput identifiers: input kind,
' button, stick, trigger and player slot. Gamepad reads them through GetFieldAttribute to route
' each configured input and to find which controller to poll.
Imports GamepadControl.XInput

Namespace GamepadData
''' <summary>
''' Kind decides which of the button, stick or trigger attributes Gamepad reads next from the same
''' field.
''' </summary>
Public Class GamepadInputKindAttribute
    Inherits Attribute

    Public ReadOnly Property Kind As GamepadInputKind
    Public Sub New(NewKind As GamepadInputKind)
        _Kind = NewKind
    End Sub
End Class

Public Class XInputButtonAttribute
    Inherits Attribute

    Public ReadOnly Property Button As XInput.Button
    Public Sub New(NewButton As XInput.Button)
        _Button = NewButton
    End Sub
End Class

Public Class XInputStickAttribute
    Inherits Attribute

    Public ReadOnly Property Stick As XInput.Stick
    Public Sub New(NewStick As XInput.Stick)
        _Stick = NewStick
    End Sub
End Class

Public Class XInputTriggerAttribute
    Inherits Attribute

    Public ReadOnly Property Trigger As XInput.Trigger
    Public Sub New(NewTrigger As XInput.Trigger)
        _Trigger = NewTrigger
    End Sub
End Class

Public Class XInputPlayerIndexAttribute
    Inherits Attribute

    Public ReadOnly Property PlayerIndex As PlayerIndex
    Public Sub New(NewPlayerIndex As PlayerIndex)
        _PlayerIndex = NewPlayerIndex
    End Sub
End Class
End Namespace
