Namespace KeyBinding.Actions

''' <summary>
''' Each member names its opposite through OppositeDirection, so Up pairs with Down and Left pairs
''' with Right.
''' </summary>
Public Enum Direction
    <OppositeDirection(Direction.Down)> Up
    <OppositeDirection(Direction.Up)> Down
    <OppositeDirection(Direction.Right)> Left
    <OppositeDirection(Direction.Left)> Right
End Enum

End Namespace
