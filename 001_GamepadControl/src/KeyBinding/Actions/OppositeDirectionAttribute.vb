' Attribute that stores one Direction value, exposed as OppositeDirection.
Namespace KeyBinding.Actions
Public Class OppositeDirectionAttribute
    Inherits Attribute

    Public ReadOnly Property OppositeDirection As Direction
    Public Sub New(NewOppositeDirection As Direction)
        OppositeDirection = NewOppositeDirection
    End Sub
End Class
End Namespace
