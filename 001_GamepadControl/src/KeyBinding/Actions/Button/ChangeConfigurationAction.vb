' Button action that asks the host to switch a gamepad's configuration. On release it raises a
' public action event carrying TargetConfiguration; the switch itself is left to whoever handles
' that event. The target is held by reference and written as an identifier obtained from the
' serialization context. It is resolved back through the deserialization context, and
' ReplaceReferencedConfiguration retargets it when a configuration is swapped out.
Imports GamepadControl.KeyBinding.Serialization
Imports System.Xml.Linq
Imports DrateVo.Extensions

Namespace KeyBinding.Actions.Button
<KeyBindingActionInputKind(GamepadData.GamepadInputKind.Button)>
<DisplayName("Konfiguration wechseln")>
<SerializableThing("ChangeConfigurationAction")>
Public Class ChangeConfigurationAction
    Inherits ButtonKeyBindingActionBase

#Region " Action Specific Properties and Methods " '---------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Event args adding the requested configuration, which is Nothing when no target was set.
    ''' </summary>
    Public Class ChangeConfigurationRequestedEventArgs
        Inherits KeyBindingPublicActionEventArgs

        Public ReadOnly Property NewConfiguration As KeyBinding.Configurations.KeyBindingConfiguration

        Public Sub New(NewSenderGamepad As GamepadData.Gamepad, NewSenderAction As KeyBindingAction, NewNewConfiguration As KeyBinding.Configurations.KeyBindingConfiguration)
            MyBase.New(NewSenderGamepad, NewSenderAction)
            _NewConfiguration = NewNewConfiguration
        End Sub
    End Class


    Private _TargetConfiguration As KeyBinding.Configurations.KeyBindingConfiguration = Nothing
    Public Property TargetConfiguration As KeyBinding.Configurations.KeyBindingConfiguration
        Get
            Return _TargetConfiguration
        End Get
        Set(value As KeyBinding.Configurations.KeyBindingConfiguration)
            Me.ExtendedChangeIfDifferent(_TargetConfiguration, value, "TargetConfiguration")
        End Set
    End Property

#End Region

    Protected Overrides Sub OnIsButtonDownChanged(IsButtonDown As Boolean, SenderGamepad As GamepadData.Gamepad)
        ' Only the release edge acts, so one press-and-release cycle requests exactly one switch.
        If IsButtonDown = True Then Exit Sub

        OnPublicAction(New ChangeConfigurationRequestedEventArgs(SenderGamepad, Me, TargetConfiguration))
    End Sub

    Public Overrides Sub ReplaceReferencedConfiguration(ToReplace As KeyBinding.Configurations.KeyBindingConfiguration, ReplaceWith As KeyBinding.Configurations.KeyBindingConfiguration)
        ' Compared by reference, so only that exact instance is replaced.
        If TargetConfiguration Is ToReplace Then TargetConfiguration = ReplaceWith
    End Sub

    ''' <summary>
    ''' The clone points at the same target instance rather than a copy of the configuration.
    ''' </summary>
    Public Overrides Function Clone() As KeyBindingAction
        Return New ChangeConfigurationAction With {
            .TargetConfiguration = Me.TargetConfiguration
            }
    End Function

    Public Sub New()

    End Sub
    Public Sub New(Context As DeserializationContext, Source As XElement)

        ' When no GUID comes back, TargetConfiguration stays Nothing.
        Dim TargetConfigurationGuid = Source.TryGetAttributeGuid("TargetConfiguration", False)
        If TargetConfigurationGuid.HasValue Then TargetConfiguration = Context.GetConfigurationByIdentifier(TargetConfigurationGuid.Value)

    End Sub
    Public Overrides Function Serialize(Context As SerializationContext) As XElement
        ' CObj gives the If expression an Object type so the Nothing branch stays a null
        ' reference; a null embedded attribute value makes the XML literal omit the attribute,
        ' which the constructor reads back as no target.
        Return _
            <ChangeConfigurationAction
                TargetConfiguration=<%= If(TargetConfiguration Is Nothing, Nothing, CObj(Context.GetConfigurationIdentifier(TargetConfiguration))) %>>
            </ChangeConfigurationAction>
    End Function
End Class
End Namespace
