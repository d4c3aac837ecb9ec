Namespace KeyBinding.Serialization

Public Interface ISerializable
    ''' <summary>
    ''' The context maps each referenced configuration to the identifier it is saved under.
    ''' </summary>
    Function Serialize(Context As SerializationContext) As XElement
End Interface

End Namespace
