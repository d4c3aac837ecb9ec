' Event arguments handing a batch of received items to handlers; DataBuffer passes the items of
' one block and the serial source the bytes it read.
Namespace Streams
    Public Class BufferDataReceivedEventArgs(Of T)
        Inherits EventArgs 'Klassen vom Typ EventArgs können auch ohne EventHandler übergeben werden.

        Public ReadOnly Property Data As IEnumerable(Of T)
            <DebuggerStepThrough()>
            Get
                Return _Data
            End Get
        End Property
        Private _Data As IEnumerable(Of T)

        <DebuggerStepThrough()>
        Public Sub New(ByVal NewData As IEnumerable(Of T))
            _Data = NewData
        End Sub
    End Class
End Namespace
