Imports GamepadControl.XInput

Public Class GamepadStateTests

    ''' <summary>Writes the pad files (padN.txt) into a new folder named by XINPUT_PAD_DIR while Action runs.</summary>
    Private Shared Sub WithPads(Pads As Dictionary(Of Integer, String), Action As Action)
        Dim Folder = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Folder)
        For Each Pad In Pads
            IO.File.WriteAllText(IO.Path.Combine(Folder, $"pad{Pad.Key}.txt"), Pad.Value)
        Next
        Environment.SetEnvironmentVariable("XINPUT_PAD_DIR", Folder)
        Try
            Action()
        Finally
            Environment.SetEnvironmentVariable("XINPUT_PAD_DIR", Nothing)
            IO.Directory.Delete(Folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub AConnectedPadGivesItsButtonsAndItsAxesPastTheDeadZones()
        ' Buttons A, right bumper, D-pad left and Start; triggers 142 and 29; sticks (8000, 30000) and (-20683, 32767).
        WithPads(New Dictionary(Of Integer, String) From {{1, "4628 142 29 8000 30000 -20683 32767"}},
                 Sub()
                     Dim State = Gamepad.GetState(PlayerIndex.Two)

                     Assert.True(State.IsConnected)
                     Dim Down = [Enum].GetValues(GetType(Button)).Cast(Of Button).Where(Function(b) State.GetButtonIsDown(b))
                     Assert.Equal("A RightBumper DPadLeft Start", String.Join(" ", Down))
                     Assert.Equal(112 / 225, State.GetTriggerValue(Trigger.Left), 9)
                     Assert.Equal(0, State.GetTriggerValue(Trigger.Right))
                     ' Each stick axis has its own dead zone of 8600, so X under it is 0 however far Y goes.
                     Dim Left = State.GetStickValue(Stick.Left), Right = State.GetStickValue(Stick.Right)
                     Assert.Equal({0, 21400 / 24167}, {Left.X, Left.Y})
                     Assert.Equal(-12083 / 24167, Right.X, 9)
                     Assert.Equal(1, Right.Y)
                 End Sub)
    End Sub

    <Fact>
    Public Sub APadWithoutAFileIsDisconnected()
        WithPads(New Dictionary(Of Integer, String) From {{0, "0 0 0 0 0 0 0"}},
                 Sub()
                     Assert.True(Gamepad.GetState(PlayerIndex.One).IsConnected)
                     Assert.False(Gamepad.GetState(PlayerIndex.Four).IsConnected)
                 End Sub)
    End Sub

End Class
