Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports DrateVo.Streams

Public Class HelperTests

    Public Class Counter
        Public Value As Integer
    End Class

    ''' <summary>
    ''' An empty subclass is enough to get a shared Counter through Singleton's Instance.
    ''' </summary>
    Private Class Counters
        Inherits Singleton(Of Counter)
    End Class

    ''' <summary>
    ''' The enum has Byte as its underlying type, so the conversion check can tell Byte apart from
    ''' Integer.
    ''' </summary>
    Private Enum Small As Byte
        One = 1
    End Enum

    <Fact>
    Public Sub GuardedThreadRunsAndCatchesWhenAsked()
        Dim Ran = False
        ' The constructor does not start the thread; the caller starts InternalThread itself.
        Dim Plain As New GuardedThread(Sub() Ran = True)
        Plain.InternalThread.Start()
        Assert.True(Plain.InternalThread.Join(5000))
        Assert.True(Ran)

        Dim Failing As New GuardedThread(Sub() Throw New IOException("disk"))
        ' With DoCatch set, the IOException surfaces in a ThreadExceptionDialog. The loop polls
        ' the open forms for it up to 100 times, 100 ms apart, about 10 seconds in all.
        Failing.DoCatch = True
        Failing.InternalThread.Start()
        Dim Dialog As ThreadExceptionDialog = Nothing
        Dim Waited = 0
        While Dialog Is Nothing AndAlso Waited < 100
            Thread.Sleep(100)
            Waited += 1
            Dialog = Application.OpenForms.OfType(Of ThreadExceptionDialog).FirstOrDefault
        End While
        Assert.NotNull(Dialog)
        ' The dialog is closed on its own thread through Invoke. Once it closes, the failing
        ' thread finishes and Join succeeds.
        Dialog.Invoke(New MethodInvoker(Sub() Dialog.DialogResult = DialogResult.Cancel))
        Assert.True(Failing.InternalThread.Join(5000))
    End Sub

    <Fact>
    Public Sub MaskingExceptionMergesTheWholeChain()
        Dim Inner As New FileNotFoundException("gone")
        Inner.Data("file") = "a.txt"
        Dim Outer As New IOException("disk", Inner)
        Outer.Data("drive") = "C"
        Dim Masking As New MaskingException(Outer)
        Dim Line = Environment.NewLine
        ' The message lists each exception in the chain, outer first, as "TypeName:" and its
        ' message on separate lines. A blank line separates one exception from the next.
        Assert.Equal("IOException:" & Line & "disk" & Line & Line & "FileNotFoundException:" & Line & "gone", Masking.Message)
        ' Data entries from every exception in the chain are merged into the masking exception.
        Assert.Equal({"C", "a.txt"}, {Masking.Data("drive"), Masking.Data("file")})
        Assert.Same(Outer, Masking.InnerException)
        Assert.Same(Outer, Masking.GetBaseException)
        ' The masking exception is expected to equal the inner FileNotFoundException even though
        ' it is a different object.
        Assert.True(Masking.Equals(Inner))

        Dim Again As New IOException("again", Outer)
        Again.Data("drive") = "D"
        ' The chain Again, Outer holds "D" then "C" for the same key, and the outermost value
        ' wins.
        Assert.Equal("D", New MaskingException(Again).Data("drive"))
    End Sub

    <Fact>
    Public Sub HelpersResolvePathsEnumsAndTimes()
        Dim S = Path.DirectorySeparatorChar
        ' Each ".." drops the preceding segment, so /a/b/../c becomes /a/c. Several arguments are
        ' joined first, so x, y, .., z becomes x/z.
        Assert.Equal(S & "a" & S & "c", Helpers.GetAbsolutePath(S & "a" & S & "b" & S & ".." & S & "c"))
        Assert.Equal("x" & S & "z", Helpers.GetAbsolutePath("x", "y", "..", "z"))
        ' A leading ".." has no segment to drop and is refused.
        Assert.Throws(Of ArgumentException)(Function() Helpers.GetAbsolutePath(".." & S & "a"))
        Assert.Equal(Small.One, Helpers.GetEnumValues(Of Small).Single)
        ' A type argument that is not an enum throws System.Data's InvalidConstraintException.
        Assert.Throws(Of Data.InvalidConstraintException)(Function() Helpers.GetEnumValues(Of Integer))
        ' The value comes back boxed as a Byte. The expected value is boxed as a Byte too, so that
        ' Equal compares like with like.
        Assert.Equal(CObj(CByte(1)), Helpers.EnumToUnderlyingType(Small.One))
        ' 86400 seconds is one day after the Unix epoch. -1 gives the last second before it.
        Dim Day = Helpers.UnixTimestampToUtc(86400)
        Assert.Equal(New Date(1970, 1, 2), Day)
        Assert.Equal(DateTimeKind.Utc, Day.Kind)
        Assert.Equal(New Date(1969, 12, 31, 23, 59, 59), Helpers.UnixTimestampToUtc(-1))
    End Sub

    <Fact>
    Public Sub AsyncSleepCallsBackLaterOnAnotherThread()
        Dim Called As New ManualResetEventSlim
        Dim CallerThread = Thread.CurrentThread.ManagedThreadId, CalledThread = 0
        ' The callback runs about 50 ms later, on a thread other than the caller's.
        Helpers.AsyncSleep(TimeSpan.FromMilliseconds(50), Sub()
                                                               CalledThread = Thread.CurrentThread.ManagedThreadId
                                                               Called.Set()
                                                           End Sub)
        Assert.True(Called.Wait(5000))
        Assert.NotEqual(CallerThread, CalledThread)
        Called.Reset()
        ' A zero delay still calls back.
        Helpers.AsyncSleep(TimeSpan.Zero, AddressOf Called.Set)
        Assert.True(Called.Wait(5000))
        ' A negative delay and a missing callback are refused when AsyncSleep is called.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Helpers.AsyncSleep(TimeSpan.FromSeconds(-1), Sub() Return))
        Assert.Throws(Of ArgumentNullException)(Sub() Helpers.AsyncSleep(TimeSpan.Zero, Nothing))
    End Sub

    <Fact>
    Public Sub IndentStringBuilderIndentsLinesWithText()
        ' Two indentations per level give two spaces per level.
        Dim Builder As New IndentStringBuilder With {.IndentationsPerLevel = 2}
        Builder.AppendLine("a")
        Builder.Indent()
        Builder.AppendLine("b{0}", 1)
        Builder.AppendLine()
        Builder.Append("c")
        Builder.UnIndent()
        Builder.AppendLine("d")
        Dim Line = Environment.NewLine
        ' Only AppendLine with text is indented. The bare AppendLine adds an empty line, and
        ' Append("c") goes in without spaces and shares its line with "d".
        Assert.Equal("a" & Line & "  b1" & Line & Line & "cd" & Line, Builder.ToString)
        ' UnIndent at level 0 throws, and so does setting a negative level directly.
        Assert.Throws(Of InvalidOperationException)(Sub() Builder.UnIndent())
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Builder.IndentLevel = -1)
    End Sub

    <Fact>
    Public Sub IntUnionAndSingletonShareTheirState()
        Dim Union As New IntUnion With {.Value_UInt32_0 = &H12345678UI}
        ' The fields overlap, and the suffix is the byte offset. The low half 0x5678 sits at
        ' offset 0 and 0x1234 at offset 2, and byte 0 holds 0x78.
        Assert.Equal({&H5678US, &H1234US}, {Union.Value_UInt16_0, Union.Value_UInt16_2})
        Assert.Equal(&H78, Union.Value_Byte_0)
        Union.Value_Int32_0 = -1
        ' Writing -1 as Int32 reads back as UInt32 4294967295. Bytes 4 to 7 stay 0, because only
        ' the first four were written.
        Assert.Equal(4294967295UI, Union.Value_UInt32_0)
        Assert.Equal(0, Union.Value_Int32_4)

        ' Every access to Instance returns the same Counter, so the increment persists.
        Counters.Instance.Value += 1
        Assert.Same(Counters.Instance, Counters.Instance)
        Assert.Equal(1, Counters.Instance.Value)
    End Sub

End Class
