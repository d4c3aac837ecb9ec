Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports DrateVo.Extensions
Imports DrateVo.Forms

''' <summary>
''' Covers hotkey registration on the desktop, LockBits pixel copying and mouse wheel helpers.
''' </summary>
Public Class DesktopTests

    ''' <summary>
    ''' Mono's X11 windows refuse the null caption of a new CreateParams, so its handle gets an empty one.
    ''' </summary>
    Private Class MonoHotkey
        Inherits Hotkey

        Public Sub New(NewKeyCode As Keys)
            MyBase.New(NewKeyCode)
        End Sub

        Public Overrides Sub CreateHandle(cp As CreateParams)
            cp.Caption = ""
            MyBase.CreateHandle(cp)
        End Sub
    End Class

    <Fact>
    Public Sub HotkeysAreRegisteredAndReleased()
        Dim Changes = 0
        ' The first hotkey on Ctrl+F7 gets it, and KeyCode reports the whole combination with its
        ' modifier.
        Using First As New MonoHotkey(Keys.F7 Or Keys.Control)
            Assert.Equal(Keys.F7 Or Keys.Control, First.KeyCode)
            Using Taken As New MonoHotkey(Keys.F7 Or Keys.Control)
                ' While First holds Ctrl+F7, a second request for it shows as Keys.None rather
                ' than an exception.
                Assert.Equal(Keys.None, Taken.KeyCode)
                ' The handler is added after construction, so it counts only the assignments that
                ' follow.
                AddHandler First.KeyCodeChanged, Sub() Changes += 1
                First.KeyCode = Keys.F8
                ' Moving First to F8 frees Ctrl+F7, and Taken can now register it.
                Taken.KeyCode = Keys.F7 Or Keys.Control
                Assert.Equal(Keys.F7 Or Keys.Control, Taken.KeyCode)
                First.KeyCode = Keys.None
                ' The two changes are First's moves to F8 and to None. Taken's change raises only
                ' its own event.
                Assert.Equal(2, Changes)
            End Using
        End Using
        ' Disposing both hotkeys releases the combination, so a new one gets Ctrl+F7 again.
        Using Again As New MonoHotkey(Keys.F7 Or Keys.Control)
            Assert.Equal(Keys.F7 Or Keys.Control, Again.KeyCode)
        End Using
    End Sub

    <Fact>
    Public Sub LockBitsCopiesPixelsOutAndBack()
        Using Picture As New Bitmap(3, 2, PixelFormat.Format32bppArgb)
            Picture.SetPixel(1, 0, Color.FromArgb(255, 10, 20, 30))
            Using Locked As New LockBits(Picture, New Rectangle(0, 0, 3, 2), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
                ' With 32bpp ARGB, a 3×2 rectangle gives one Int32 per pixel, row by row. Pixel
                ' (1,0) is at 0*3+1 = 1 and pixel (2,1) is at 1*3+2 = 5.
                Dim Pixels = Locked.CopyToInt32Array
                Assert.Equal(6, Pixels.Length)
                Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb, Pixels(1))
                Pixels(5) = Color.Red.ToArgb
                Locked.CopyFromInt32Array(Pixels)
            End Using
            ' The bitmap is read after the Using block ends, so the written array has reached it
            ' once unlocked.
            Assert.Equal(Color.Red.ToArgb, Picture.GetPixel(2, 1).ToArgb)
        End Using

        Using Picture As New Bitmap(3, 2, PixelFormat.Format24bppRgb)
            Picture.SetPixel(0, 1, Color.FromArgb(1, 2, 3))
            Using Locked As New LockBits(Picture, New Rectangle(0, 0, 3, 2), ImageLockMode.ReadWrite, PixelFormat.Format24bppRgb)
                ' A 24bpp row holds 3 pixels × 3 bytes = 9 bytes, and GDI+ pads each row to a
                ' multiple of 4, so the stride is 12 and two rows give 24 bytes.
                Dim Bytes = Locked.CopyToByteArray
                Assert.Equal(24, Bytes.Length)
                ' Row 1 starts at Stride. Its first pixel is stored blue, green, red, so
                ' Color(1,2,3) appears as 3,2,1.
                Assert.Equal(New Byte() {3, 2, 1}, Bytes.Skip(Locked.Stride).Take(3))
                ' Stride + 3 is the blue byte of pixel (1,1). Setting it to 255 turns that black
                ' pixel pure blue.
                Bytes(Locked.Stride + 3) = 255
                Locked.CopyFromByteArray(Bytes)
            End Using
            Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb, Picture.GetPixel(1, 1).ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub WheelDeltaGivesDirectionAndWholeSteps()
        ' Negative deltas count as Towards and positive ones as Away. -240 is two notches of the
        ' standard 120 per notch, while 60 falls short of one notch and gives 0 whole steps.
        Dim Towards As New MouseEventArgs(MouseButtons.None, 0, 0, 0, -240)
        Dim Away As New MouseEventArgs(MouseButtons.None, 0, 0, 0, 60)
        Dim Still As New MouseEventArgs(MouseButtons.None, 0, 0, 0, 0)
        Assert.Equal({MouseEventArgsExtensions.MouseWheelDirection.Towards, MouseEventArgsExtensions.MouseWheelDirection.Away, MouseEventArgsExtensions.MouseWheelDirection.None},
                     {Towards.WheelDirection, Away.WheelDirection, Still.WheelDirection})
        Assert.Equal({2, 0}, {Towards.WheelSteps, Away.WheelSteps})
    End Sub

End Class
