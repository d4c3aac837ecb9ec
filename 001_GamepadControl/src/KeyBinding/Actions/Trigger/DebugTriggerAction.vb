' Trigger action that accepts trigger values and does nothing with them. It keeps no settings, so
' cloning returns a fresh instance, its XML is an empty DebugTriggerAction element, and the
' deserializing constructor reads nothing.
Imports System.ComponentModel

Namespace KeyBinding.Actions.Trigger
<DisplayName("Debug-Aktion für Trigger")>
<KeyBindingActionInputKind(GamepadData.GamepadInputKind.Trigger)>
<Serialization.SerializableThing("DebugTriggerAction")>
Public Class DebugTriggerAction
    Inherits TriggerKeyBindingAction

    Public Overrides Sub UpdateTriggerValue(TriggerValue As Double, SenderGamepad As GamepadData.Gamepad)
    End Sub
    Public Overrides Function Clone() As KeyBindingAction
        Return New DebugTriggerAction()
    End Function


    Public Sub New()

    End Sub
    ''' <summary>
    ''' Has the same signature as the other actions' deserializing constructors; Source is not read.
    ''' </summary>
    Public Sub New(Context As GamepadControl.KeyBinding.Serialization.DeserializationContext, Source As System.Xml.Linq.XElement)

    End Sub


    Public Overrides Function Serialize(Context As Serialization.SerializationContext) As XElement
        Dim XmlNamespace As XNamespace = ""
        Dim XName_DebugTriggerAction As XName = XmlNamespace.GetName("DebugTriggerAction")

        Return New XElement(XName_DebugTriggerAction)
    End Function


End Class
End Namespace
