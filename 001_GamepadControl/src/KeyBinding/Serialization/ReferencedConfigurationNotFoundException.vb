Namespace KeyBinding.Serialization
''' <summary>
''' Occurs when a deserialized action references a configuration that is not available.
''' </summary>
Public Class ReferencedConfigurationNotFoundException
    Inherits Exception
End Class
End Namespace
