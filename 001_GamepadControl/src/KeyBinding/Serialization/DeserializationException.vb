' Exception type for deserialization failures, carrying only a message.
Namespace KeyBinding.Serialization
Public Class DeserializationException
    Inherits Exception

    Public Sub New(NewMessage As String)
        MyBase.New(NewMessage)
    End Sub
End Class
End Namespace
