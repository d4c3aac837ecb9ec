Imports GamepadControl.KeyBinding.Configurations

Namespace KeyBinding.Serialization
''' <summary>
''' Represents the environment of a serialization. Stores custom serialization info that is necessary for 
''' serializing key binding actions.
''' </summary>
Public Class SerializationContext
    ''' <summary>
    ''' Every configuration an action may reference must be added with its ID before serializing.
    ''' The same IDs are the ones DeserializationContext expects when loading.
    ''' </summary>
    Private _ReferencableConfigurations As New Dictionary(Of KeyBindingConfiguration, Guid)
    ''' <summary>
    ''' Gets referencable configurations and their ID for the serialization
    ''' </summary>
    Public ReadOnly Property ReferencableConfigurations As Dictionary(Of KeyBindingConfiguration, Guid)
        <DebuggerStepThrough()> _
        Get
            Return _ReferencableConfigurations
        End Get
    End Property

    ''' <summary>
    ''' Gets the identifier of a configuration or Guid.Empty if no configuration was provided.
    ''' </summary>
    ''' <param name="Configuration">The configuration or nothing</param>
    ''' <returns>A Guid</returns>
    Public Function GetConfigurationIdentifier(ByVal Configuration As KeyBindingConfiguration) As Guid
        If Configuration Is Nothing Then Return Guid.Empty
        ' Throws KeyNotFoundException for a configuration that was not registered; Nothing is
        ' never looked up.
        Return ReferencableConfigurations(Configuration)
    End Function
End Class
End Namespace
