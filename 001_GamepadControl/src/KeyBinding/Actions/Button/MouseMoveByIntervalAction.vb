' Nudges the mouse cursor by Steps pixels in one direction on each press. It reads and writes
' Cursor.Position directly rather than going through SendInput. A release does nothing, and
' holding the button does not repeat, because the base class reports only changes.
Imports GamepadControl.KeyBinding.Serialization
Imports System.Xml.Linq
Imports DrateVo.Extensions

Namespace KeyBinding.Actions.Button
<KeyBindingActionInputKind(GamepadData.GamepadInputKind.Button)>
<DisplayName("Maus verschieben")>
<SerializableThing("MouseMoveByIntervalAction")>
Public Class MouseMoveByIntervalAction
    Inherits ButtonKeyBindingActionBase

    Private _Direction As Direction = Direction.Up
    Public Property Direction As Direction
        Get
            Return _Direction
        End Get
        Set(value As Direction)
            Me.ExtendedChangeIfDifferent(_Direction, value, "Direction")
        End Set
    End Property

    Private _Steps As Integer = 1
    Public Property Steps As Integer
        Get
            Return _Steps
        End Get
        Set(value As Integer)
            Me.ExtendedChangeIfDifferent(_Steps, value, "Steps")
        End Set
    End Property

    Protected Overrides Sub OnIsButtonDownChanged(IsButtonDown As Boolean, SenderGamepad As GamepadData.Gamepad)

        ' Only the press edge moves the cursor.
        If IsButtonDown = False Then Exit Sub

        Dim Position = System.Windows.Forms.Cursor.Position
        Dim PositionX = Position.X
        Dim PositionY = Position.Y
        ' Screen Y grows downward, so Up subtracts: a cursor at (100, 200) moved Up with Steps 5
        ' lands at (100, 195). A negative Steps reverses the direction, and a Direction value with
        ' no Case leaves the cursor where it is.
        Select Case Me.Direction
            Case Direction.Up : PositionY -= Steps
            Case Direction.Down : PositionY += Steps
            Case Direction.Left : PositionX -= Steps
            Case Direction.Right : PositionX += Steps
        End Select

        Dim NewPosition As New System.Drawing.Point(PositionX, PositionY)
        System.Windows.Forms.Cursor.Position = NewPosition
    End Sub

    Public Overrides Function Clone() As KeyBindingAction
        Return New MouseMoveByIntervalAction With {.Direction = Me.Direction, .Steps = Me.Steps}
    End Function

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Restores Direction and Steps from the attributes that Serialize writes.
    ''' </summary>
    Public Sub New(Context As DeserializationContext, Source As XElement)

        Me.Direction = Source.GetAttributeEnum(Of Direction)("Direction")
        Me.Steps = Source.GetAttributeInteger("Steps")

    End Sub

    Public Overrides Function Serialize(Context As SerializationContext) As XElement

        Return New XElement(XName.Get("MouseMoveByIntervalAction"),
                            New XAttribute(XName.Get("Direction"), Me.Direction),
                            New XAttribute(XName.Get("Steps"), Me.Steps)
                            )
    End Function
End Class
End Namespace
