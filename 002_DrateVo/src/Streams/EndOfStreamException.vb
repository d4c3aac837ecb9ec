' Exception with a default message saying the stream has already been read to its end; the other
' constructor takes a custom message instead.
Namespace Streams
    Public Class EndOfStreamException
        Inherits Exception

        <DebuggerStepThrough()>
        Public Sub New()

            MyBase.New("Der Stream ist bereits zu Ende gelesen.")

        End Sub

        <DebuggerStepThrough()>
        Public Sub New(ByVal NewMessage As String)

            MyBase.New(NewMessage)

        End Sub

    End Class
End Namespace
