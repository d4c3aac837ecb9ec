' Turns stick movement into relative mouse-cursor moves. The base class converts the stick
' position into whole-step X and Y amounts, and this class sends them as one mouse-move input. It
' adds no settings of its own, so its XML is just the base element wrapped in Base. Its
' constructors leave all state to the base.
Imports GamepadControl.Native.SendInput
Imports DrateVo

Namespace KeyBinding.Actions.Stick
<KeyBindingActionInputKind(GamepadData.GamepadInputKind.Stick)>
<Serialization.SerializableThing("MouseMoveAction")>
<DisplayName("Maus bewegen")>
Public Class MouseMoveAction
    Inherits StickKeyBindingActionBase

    <MultithreadingAwareness()>
    Protected Overrides Sub ApplyActionCore(MovementX As Integer, MovementY As Integer)
        ' With only the MOVE flag set, dx and dy are relative offsets, as in Win32 SendInput mouse
        ' input.
        Dim MoveInput As New Native.SendInput.Input()
        MoveInput.Type = Native.SendInput.Type.Mouse
        MoveInput.Data.MouseInput.dx = MovementX
        MoveInput.Data.MouseInput.dy = MovementY
        MoveInput.Data.MouseInput.dwFlags = MouseEventFlags.MOVE
        Native.SendInput.NativeMethods.DispatchSendInput(MoveInput)
    End Sub
    Protected Overrides Function CloneStickKeyBindingActionBase() As Actions.Stick.StickKeyBindingActionBase
        Return New MouseMoveAction()
    End Function


    Public Sub New()

    End Sub
    Public Sub New(Context As Serialization.DeserializationContext, Source As XElement)
        MyBase.New(Context, Source.Element("Base").Element("StickKeyBindingActionBase"))
    End Sub


    Public Overrides Function Serialize(Context As Serialization.SerializationContext) As XElement
        Dim XmlNamespace As XNamespace = ""
        Dim XName_MouseMoveAction As XName = XmlNamespace.GetName("MouseMoveAction")
        Dim XName_Base As XName = XmlNamespace.GetName("Base")

        Dim Result As New XElement(XName_MouseMoveAction)
        Result.Add(New XElement(XName_Base, MyBase.Serialize(Context)))

        Return Result
    End Function

End Class
End Namespace
