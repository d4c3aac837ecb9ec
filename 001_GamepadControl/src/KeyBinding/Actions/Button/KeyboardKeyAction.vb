' Mirrors a gamepad button as a keyboard key through SendInput: a press sends key-down and a
' release sends key-up. Mode chooses between sending a virtual-key code and sending a Unicode
' character in the scan field. VirtualKey and Character are both kept and serialized whatever the
' mode, so switching modes does not lose the other setting.
Imports GamepadControl.Native.SendInput
Imports GamepadControl.KeyBinding.Serialization
Imports System.Xml.Linq
Imports DrateVo.Extensions

Namespace KeyBinding.Actions.Button
<SerializableThing("KeyboardKeyAction")>
<DisplayName("Tastaturtaste")>
<KeyBindingActionInputKind(GamepadData.GamepadInputKind.Button)>
Public Class KeyboardKeyAction
    Inherits ButtonKeyBindingActionBase

    Private _Mode As KeyboardMode = KeyboardMode.VirtualKey
    Public Property Mode As KeyboardMode
        Get
            Return _Mode
        End Get
        Set(value As KeyboardMode)
            Me.ExtendedChangeIfDifferent(_Mode, value, "Mode")
        End Set
    End Property

    Private _VirtualKey As VirtualKey = VirtualKey.A
    Public Property VirtualKey As VirtualKey
        Get
            Return _VirtualKey
        End Get
        Set(value As VirtualKey)
            Me.ExtendedChangeIfDifferent(_VirtualKey, value, "VirtualKey")
        End Set
    End Property

    Private _Character As Char = "a"c
    Public Property Character As Char
        Get
            Return _Character
        End Get
        Set(value As Char)
            Me.ExtendedChangeIfDifferent(_Character, value, "Character")
        End Set
    End Property

    Protected Overrides Sub OnIsButtonDownChanged(IsButtonDown As Boolean, SenderGamepad As GamepadData.Gamepad)

        ' A fresh input is built for every edge, so no flags carry over from a previous event.
        Dim _KeyboardInput As New KeyboardInput

        ' In VirtualKey mode, Character is ignored; in Character mode the virtual key is left at
        ' its default.
        If Mode = KeyboardMode.VirtualKey Then _KeyboardInput.VirtualKey = VirtualKey
        ' Character mode sets the Unicode flag and puts the UTF-16 code unit in the scan field;
        ' 'a' (U+0061) gives scan 97.
        If Mode = KeyboardMode.Character Then
            _KeyboardInput.Flags = _KeyboardInput.Flags Or KeyEventFlags.Unicode
            ' The code unit's 16 bits as they are, so characters above U+7FFF fit too.
            _KeyboardInput.Scan = BitConverter.ToInt16(BitConverter.GetBytes(Character), 0)
        End If
        ' Key-up is ORed onto the flags already set, so in Character mode the release also carries
        ' the Unicode flag and matches the press.
        If Not IsButtonDown Then
            _KeyboardInput.Flags = _KeyboardInput.Flags Or KeyEventFlags.KeyUp
        End If

        ' Exactly one keyboard input is dispatched per press or release edge.
        NativeMethods.DispatchSendInput(New Input With {.Type = Type.Keyboard,
                                                        .Data = New Data With {
                                                            .KeyboardInput = _KeyboardInput
                                                            }})

    End Sub

    Public Overrides Function Clone() As KeyBindingAction
        Return New KeyboardKeyAction With {
            .Mode = Mode,
            .VirtualKey = VirtualKey,
            .Character = Character
           }
    End Function

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Reads back the three attributes that Serialize writes, by the same names.
    ''' </summary>
    Public Sub New(Context As DeserializationContext, Source As XElement)

        Mode = Source.GetAttributeEnum(Of KeyboardMode)("Mode")
        VirtualKey = Source.GetAttributeEnum(Of VirtualKey)("VirtualKey")
        Character = Source.GetAttributeChar("Character")

    End Sub
    ''' <summary>
    ''' All three values are written regardless of Mode, so the unused one survives a save and load.
    ''' </summary>
    Public Overrides Function Serialize(Context As SerializationContext) As XElement

        Return New XElement(XName.Get("KeyboardKeyAction"),
                            New XAttribute(XName.Get("Mode"), Mode),
                            New XAttribute(XName.Get("VirtualKey"), VirtualKey),
                            New XAttribute(XName.Get("Character"), Character)
                            )
    End Function
End Class

End Namespace
