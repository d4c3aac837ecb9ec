Imports GamepadControl.GamepadData
Imports GamepadControl.KeyBinding.Actions.Stick

Public Class StickActionTests

    ''' <summary>
    ''' The expected log fits 0.5 × 10 = 5 steps a unit of time: 0.3 gives 1.5, so 1 is sent and 0.5
    ''' kept, and the second 0.3 adds 1.5 to the kept 0.5 and sends exactly 2.
    ''' </summary>
    <Fact>
    Public Sub MouseMoveSendsWholeStepsAndKeepsTheFraction()
        Dim Pad As New Gamepad(PlayerNumber.One)
        Dim Action As New MouseMoveAction With {.Speed = 10}
        Dim Log = SendInputLog.Capture(Sub()
                                           Action.UpdateStickValue(New Vector2D(0.5, 0), Pad)
                                           Action.ApplyAction(Pad, 0.3)
                                           Action.ApplyAction(Pad, 0.3)
                                       End Sub)
        Assert.Equal({"mouse dx=1 dy=0 data=0 flags=1", "mouse dx=2 dy=0 data=0 flags=1"}, Log)
    End Sub

    <Fact>
    Public Sub SlopeSpeedAndInversionShapeTheMovement()
        Dim Pad As New Gamepad(PlayerNumber.One)
        Dim Action As New MouseMoveAction With {.Speed = 100, .SlopeMode = SlopeMode.Quadratic, .InvertX = True}
        Dim Log = SendInputLog.Capture(Sub()
                                           ' Stick up and right: the length 0.5 squared gives 25 steps a unit of time,
                                           ' X turned round, and stick up is screen up.
                                           Action.UpdateStickValue(New Vector2D(0.3, 0.4), Pad)
                                           ' Using 1.01 rather than 1 puts the totals at 25.25 ×
                                           ' 0.6 = 15.15 and 25.25 × 0.8 = 20.2, just clear of
                                           ' whole numbers, so the steps sent are 15 and 20.
                                           Action.ApplyAction(Pad, 1.01)
                                           ' A still stick followed by another ApplyAction adds no
                                           ' entry, so the kept fractions 0.15 and 0.2 are never
                                           ' sent on their own.
                                           Action.UpdateStickValue(New Vector2D(0, 0), Pad)
                                           Action.ApplyAction(Pad, 1)
                                       End Sub)
        Assert.Equal({"mouse dx=-15 dy=-20 data=0 flags=1"}, Log)
    End Sub

    <Fact>
    Public Sub MouseWheelSendsWheelAndHorizontalWheel()
        Dim Pad As New Gamepad(PlayerNumber.Two)
        Dim Action As New MouseWheelAction With {.Speed = 120}
        Dim Log = SendInputLog.Capture(Sub()
                                           ' Stick X alone yields the first entry with data 120,
                                           ' and stick Y alone the second with data -120, so a
                                           ' full push sends Speed with the sign of Y turned round
                                           ' and each axis gets its own flags value.
                                           Action.UpdateStickValue(New Vector2D(1, 0), Pad)
                                           Action.ApplyAction(Pad, 1)
                                           Action.UpdateStickValue(New Vector2D(0, 1), Pad)
                                           Action.ApplyAction(Pad, 1)
                                       End Sub)
        Assert.Equal({"mouse dx=0 dy=0 data=120 flags=4096", "mouse dx=0 dy=0 data=-120 flags=2048"}, Log)
    End Sub

End Class
