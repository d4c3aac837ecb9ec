' Common base for every bound action. Subclasses supply Clone and Serialize, may override
' ReplaceReferencedConfiguration, and raise PublicAction through OnPublicAction.
' SubTypesOfInputKind finds the action types marked for a given gamepad input kind, for example so
' that only trigger actions are offered for a trigger.
Imports DrateVo

Namespace KeyBinding.Actions
Public MustInherit Class KeyBindingAction
    Inherits Wpf.NotifyPropertyChanged
    Implements Serialization.ISerializable

    Public MustOverride Function Clone() As KeyBindingAction
    Public MustOverride Function Serialize(Context As Serialization.SerializationContext) As XElement Implements Serialization.ISerializable.Serialize


    Public Shared Function SubTypesOfInputKind(Kind As GamepadData.GamepadInputKind) As IEnumerable(Of Type)
        ' Single() requires exactly one KeyBindingActionInputKind attribute on each returned type.
        Return DrateVo.Extensions.AttributeExtensions.SubTypesWithAttribute(Of KeyBindingActionInputKindAttribute)(GetType(KeyBindingAction)).
            Where(Function(TypeWithAttributes) TypeWithAttributes.Attributes.Single().Kind = Kind).
            Select(Function(TypeWithAttributes) TypeWithAttributes.Type)
    End Function


    Public Event PublicAction As EventHandler(Of KeyBindingPublicActionEventArgs)
    Protected Sub OnPublicAction(e As KeyBindingPublicActionEventArgs)
        RaiseEvent PublicAction(Me, e)
    End Sub


    Public Overridable Sub ReplaceReferencedConfiguration(ToReplace As Configurations.KeyBindingConfiguration, ReplaceWith As Configurations.KeyBindingConfiguration)

    End Sub

End Class
End Namespace
