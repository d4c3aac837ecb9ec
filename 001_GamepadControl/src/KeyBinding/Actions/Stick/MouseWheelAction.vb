' Turns stick movement into mouse-wheel turns. Horizontal deflection drives the horizontal wheel
' and vertical deflection drives the vertical wheel, using the whole-step amounts computed by the
' base class. Like MouseMoveAction, it has no settings of its own and serializes only the wrapped
' base element.
Imports GamepadControl.Native.SendInput
Imports DrateVo

Namespace KeyBinding.Actions.Stick
<KeyBindingActionInputKind(GamepadData.GamepadInputKind.Stick)>
<Serialization.SerializableThing("MouseWheelAction")>
<DisplayName("Mausrad drehen")>
Public Class MouseWheelAction
    Inherits StickKeyBindingActionBase

    <MultithreadingAwareness()>
    Protected Overrides Sub ApplyActionCore(MovementX As Integer, MovementY As Integer)
        ' Each non-zero axis is sent as its own input, because one mouse input carries a single
        ' wheel amount in mouseData. A tick with both axes at zero sends nothing.
        If MovementX <> 0 Then SendInput(MovementX, MouseEventFlags.HWHEEL)
        If MovementY <> 0 Then SendInput(MovementY, MouseEventFlags.WHEEL)
    End Sub
    Private Sub SendInput(Data As Integer, Flags As Native.SendInput.MouseEventFlags)
        Dim WheelInput As New Native.SendInput.Input()
        WheelInput.Type = Native.SendInput.Type.Mouse
        ' For wheel input the amount travels in mouseData, not in dx or dy.
        WheelInput.Data.MouseInput.mouseData = Data
        WheelInput.Data.MouseInput.dwFlags = Flags
        Native.SendInput.NativeMethods.DispatchSendInput(WheelInput)
    End Sub
    Protected Overrides Function CloneStickKeyBindingActionBase() As Actions.Stick.StickKeyBindingActionBase
        Return New MouseWheelAction()
    End Function

    Public Sub New()

    End Sub
    Public Sub New(Context As Serialization.DeserializationContext, Source As XElement)
        MyBase.New(Context, Source.Element("Base").Element("StickKeyBindingActionBase"))
    End Sub


    Public Overrides Function Serialize(Context As Serialization.SerializationContext) As XElement
        Dim XmlNamespace As XNamespace = ""
        Dim XName_MouseWheelAction As XName = XmlNamespace.GetName("MouseWheelAction")
        Dim XName_Base As XName = XmlNamespace.GetName("Base")

        Dim Result As New XElement(XName_MouseWheelAction)
        Result.Add(New XElement(XName_Base, MyBase.Serialize(Context)))

        Return Result
    End Function

End Class
End Namespace
