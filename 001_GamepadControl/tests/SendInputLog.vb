' The tests share the SendInput log and the pad folder, which are named by environment variables.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Collects the lines that the user32 stand-in (stubs/user32.c) writes for each SendInput record.
''' </summary>
Module SendInputLog

    Public Function Capture(Action As Action) As String()
        Dim Path = IO.Path.GetTempFileName()
        Environment.SetEnvironmentVariable("SENDINPUT_LOG", Path)
        Try
            Action()
        Finally
            Environment.SetEnvironmentVariable("SENDINPUT_LOG", Nothing)
        End Try
        Dim Lines = IO.File.ReadAllLines(Path)
        IO.File.Delete(Path)
        Return Lines
    End Function

End Module
