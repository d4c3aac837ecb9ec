Imports System.Drawing
Imports System.Windows.Forms
Imports GamepadControl.GamepadData
Imports GamepadControl.KeyBinding.Actions
Imports GamepadControl.KeyBinding.Actions.Button
Imports GamepadControl.Native.SendInput

''' <summary>
''' Drives button actions directly through UpdateIsButtonDown and checks the input records they
''' send, read back through SendInputLog, or their effect on the cursor or the file system.
''' </summary>
Public Class ButtonActionTests

    ''' <summary>
    ''' A press followed by a release on the same pad, the pair of changes each button action reacts
    ''' to.
    ''' </summary>
    Private Shared Sub Tap(Action As ButtonKeyBindingActionBase, Pad As Gamepad)
        Action.UpdateIsButtonDown(True, Pad)
        Action.UpdateIsButtonDown(False, Pad)
    End Sub

    <Fact>
    Public Sub AKeyIsPressedAndReleasedByVirtualKeyAndAsACharacter()
        Dim Pad As New Gamepad(PlayerNumber.One)
        Dim Log = SendInputLog.Capture(Sub()
                                           ' Virtual-key mode sends F1's key code with scan 0,
                                           ' flag 0 for down and KeyUp (2) for up; the Character
                                           ' set alongside is ignored.
                                           Tap(New KeyboardKeyAction With {.VirtualKey = VirtualKey.F1, .Character = "x"c}, Pad)
                                           ' Character mode sends virtual key 0 and the
                                           ' character's UTF-16 code as the scan (한 is 54620),
                                           ' flagged Unicode (4) and then Unicode|KeyUp (6).
                                           Tap(New KeyboardKeyAction With {.Mode = KeyboardMode.Character, .VirtualKey = VirtualKey.F1, .Character = "한"c}, Pad)
                                       End Sub)
        Assert.Equal({"keyboard vk=112 scan=0 flags=0", "keyboard vk=112 scan=0 flags=2",
                      "keyboard vk=0 scan=54620 flags=4", "keyboard vk=0 scan=54620 flags=6"}, Log)
    End Sub

    <Fact>
    Public Sub AButtonActionFiresOnlyOnAChangeOfEachGamepad()
        Dim One As New Gamepad(PlayerNumber.One), Two As New Gamepad(PlayerNumber.Two)
        Dim Key As New KeyboardKeyAction With {.VirtualKey = VirtualKey.A}
        Dim Log = SendInputLog.Capture(Sub()
                                           ' Sends nothing, because the pad is already up.
                                           Key.UpdateIsButtonDown(False, One) ' up is where every pad starts
                                           Key.UpdateIsButtonDown(True, One)
                                           ' A repeated down on the same pad sends nothing.
                                           Key.UpdateIsButtonDown(True, One)
                                           ' Pad Two keeps its own state, so its first down sends
                                           ' again even though One is still down.
                                           Key.UpdateIsButtonDown(True, Two)
                                           Key.UpdateIsButtonDown(False, One)
                                       End Sub)
        ' Three records: One down, Two down, One up.
        Assert.Equal({"keyboard vk=65 scan=0 flags=0", "keyboard vk=65 scan=0 flags=0", "keyboard vk=65 scan=0 flags=2"}, Log)
    End Sub

    <Fact>
    Public Sub MouseButtonsGoDownAndUp()
        Dim Pad As New Gamepad(PlayerNumber.One)
        Dim Log = SendInputLog.Capture(Sub()
                                           For Each Button In {MouseButton.Left, MouseButton.Right, MouseButton.Middle}
                                               Tap(New MouseButtonAction With {.Button = Button}, Pad)
                                           Next
                                       End Sub)
        ' Down then up for each button: left 2 and 4, right 8 and 16, middle 32 and 64, with no
        ' movement or wheel data.
        Assert.Equal({2, 4, 8, 16, 32, 64}.Select(Function(f) $"mouse dx=0 dy=0 data=0 flags={f}"), Log)
    End Sub

    <Fact>
    Public Sub AnUnknownMouseButtonThrowsAndSendsNothing()
        ' 3 lies outside Left, Right and Middle.
        Dim Action As New MouseButtonAction With {.Button = CType(3, MouseButton)}
        Dim Log = SendInputLog.Capture(Sub() Assert.Throws(Of DrateVo.NopeException)(Sub() Action.UpdateIsButtonDown(True, New Gamepad(PlayerNumber.One))))
        ' The empty log shows the throw comes before any record is sent.
        Assert.Empty(Log)
    End Sub

    <Fact>
    Public Sub MoveByIntervalMovesTheCursorOnPressOnly()
        Dim Pad As New Gamepad(PlayerNumber.One)
        Cursor.Position = New Point(300, 300)
        ' If the release also moved the cursor, X would be 310, not 305.
        Tap(New MouseMoveByIntervalAction With {.Direction = Direction.Right, .Steps = 5}, Pad)
        Assert.Equal(New Point(305, 300), Cursor.Position)
        Tap(New MouseMoveByIntervalAction With {.Direction = Direction.Up, .Steps = 7}, Pad)
        Tap(New MouseMoveByIntervalAction With {.Direction = Direction.Left, .Steps = 11}, Pad)
        Tap(New MouseMoveByIntervalAction With {.Direction = Direction.Down, .Steps = 2}, Pad)
        ' From (305, 300): up 7 gives Y 293, left 11 gives X 294, down 2 gives Y 295, since screen
        ' Y grows downward.
        Assert.Equal(New Point(294, 295), Cursor.Position)
    End Sub

    <Fact>
    Public Sub RunProgramStartsTheFileWithItsArgumentsOnPress()
        Dim Folder = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Folder)
        Try
            Dim Made = IO.Path.Combine(Folder, "made")
            ' touch creates the file named in Arguments, so its appearance proves the program ran
            ' with those arguments.
            Dim Action As New RunProgramAction With {.FilePath = "/usr/bin/touch", .Arguments = Made}
            Action.UpdateIsButtonDown(True, New Gamepad(PlayerNumber.One))
            Dim Waited = Stopwatch.StartNew()
            ' The program runs on its own, so the test polls every 20 ms for up to ten seconds
            ' instead of checking once.
            Do Until IO.File.Exists(Made) OrElse Waited.Elapsed.TotalSeconds > 10
                Threading.Thread.Sleep(20)
            Loop
            Assert.True(IO.File.Exists(Made))
        Finally
            ' The recursive delete removes the created file with the folder, even when the
            ' assertion fails.
            IO.Directory.Delete(Folder, True)
        End Try
    End Sub

    <Theory>
    <InlineData(True, "67 66 65")>
    <InlineData(False, "65 66 67")>
    Public Sub ASequencePressesInOrderAndReleasesInTheChosenOrder(Reverse As Boolean, ReleaseOrder As String)
        ' Reverse releases the last-pressed key first.
        Dim Sequence As New SequenceAction With {.ReverseOrderOnKeyUp = Reverse}
        For Each Key In {VirtualKey.A, VirtualKey.B, VirtualKey.C}
            Sequence.Actions.Add(New SequenceActionSubAction With {.Action = New KeyboardKeyAction With {.VirtualKey = Key}})
        Next
        Dim Pad As New Gamepad(PlayerNumber.One)
        Dim Keys = Function(Vks As String, Flags As Integer) Vks.Split(" "c).Select(Function(vk) $"keyboard vk={vk} scan=0 flags={Flags}")
        ' Presses go in list order: A, B, C as 65, 66, 67.
        Assert.Equal(Keys("65 66 67", 0), SendInputLog.Capture(Sub() Sequence.UpdateIsButtonDown(True, Pad)))
        ' Releases carry flag 2 (KeyUp), in reverse or list order according to
        ' ReverseOrderOnKeyUp.
        Assert.Equal(Keys(ReleaseOrder, 2), SendInputLog.Capture(Sub() Sequence.UpdateIsButtonDown(False, Pad)))
    End Sub

End Class
