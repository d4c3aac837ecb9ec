Namespace Streams

    ''' <summary>
    ''' A source of buffered data items.
    ''' </summary>
    ''' <typeparam name="T">Type of the data items.</typeparam>
    Public Interface IDataBufferSource(Of T)
        Event DataReceived As EventHandler(Of BufferDataReceivedEventArgs(Of T))
        Sub Flush()
        ''' <summary>
        ''' Returns Boolean, so it decides equality of two items, not their order.
        ''' </summary>
        Function CompareData(Item1 As T, Item2 As T) As Boolean
    End Interface

End Namespace
