' Mirrors a gamepad button as a mouse button through SendInput. Each press or release edge sends
' the configured button's down or up flag and no movement data. The button choice is persisted as
' a single attribute.
Imports GamepadControl.Native.SendInput
Imports GamepadControl.KeyBinding.Serialization
Imports System.Xml.Linq
Imports DrateVo.Extensions

Namespace KeyBinding.Actions.Button
<DisplayName("Maustaste")>
<KeyBindingActionInputKind(GamepadData.GamepadInputKind.Button)>
<SerializableThing("MouseButtonAction")>
Public Class MouseButtonAction
    Inherits ButtonKeyBindingActionBase

    Private _Button As MouseButton = MouseButton.Left
    Public Property Button As MouseButton
        Get
            Return _Button
        End Get
        Set(value As MouseButton)
            Me.ExtendedChangeIfDifferent(_Button, value, "Button")
        End Set
    End Property

    Protected Overrides Sub OnIsButtonDownChanged(IsButtonDown As Boolean, SenderGamepad As GamepadData.Gamepad)

        Dim MouseEvent As MouseEventFlags

        ' Maps the button and the edge to a single flag; Right released, for example, gives
        ' RightUp.
        Select Case Me.Button
            Case MouseButton.Left : MouseEvent = If(IsButtonDown = True, MouseEventFlags.LeftDown, MouseEventFlags.LeftUp)
            Case MouseButton.Right : MouseEvent = If(IsButtonDown = True, MouseEventFlags.RightDown, MouseEventFlags.RightUp)
            Case MouseButton.Middle : MouseEvent = If(IsButtonDown = True, MouseEventFlags.MiddleDown, MouseEventFlags.MiddleUp)
            ' Any MouseButton value besides Left, Right or Middle throws here, before any input is
            ' sent.
            Case Else : Throw New DrateVo.NopeException
        End Select

        ' Only dwFlags is set; the position fields stay at their defaults, so the cursor is not
        ' moved.
        NativeMethods.DispatchSendInput(New Input With {.Type = Type.Mouse,
                                                        .Data = New Data With {
                                                            .MouseInput = New MouseInput With {
                                                            .dwFlags = MouseEvent
                                                            }
                                                          }
                       })
    End Sub

    Public Overrides Function Clone() As KeyBindingAction
        Return New MouseButtonAction With {
            .Button = Me.Button
        }
    End Function

    Public Sub New()

    End Sub
    Public Sub New(Context As DeserializationContext, Source As XElement)

        ' Reads the Button attribute that Serialize writes.
        Me.Button = Source.GetAttributeEnum(Of MouseButton)("Button")

    End Sub
    Public Overrides Function Serialize(Context As SerializationContext) As XElement


        Return New XElement(XName.Get("MouseButtonAction"),
                            New XAttribute(XName.Get("Button"), Me.Button)
                            )

    End Function
End Class
End Namespace
