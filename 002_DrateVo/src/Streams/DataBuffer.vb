' Splits the item stream of an IDataBufferSource into blocks at each occurrence of a delimiter
' sequence. The source's DataReceived drives SourceDataReceived, which appends each item to the
' current block and feeds it to a DataDelimiter; on a full match the delimiter items are cut off
' and the block is raised through BlockReceived. Flush first lets the source deliver pending data,
' then emits the unterminated remainder.
Namespace Streams
    Public Class DataBuffer(Of T)
        Public Event BlockReceived As EventHandler(Of BufferDataReceivedEventArgs(Of T))

        <DebuggerStepThrough()>
        Private Sub OnBlockReceived(ByVal Block As DataBlock(Of T))

            ' Handlers receive an array copy of the block and run while the caller's lock is held.
            RaiseEvent BlockReceived(Me, New BufferDataReceivedEventArgs(Of T)(Block.ToArray))

        End Sub

        Public ReadOnly Property Source As IDataBufferSource(Of T)
            <DebuggerStepThrough()>
            Get
                Return _Source
            End Get
        End Property
        Private _Source As IDataBufferSource(Of T)

        Public ReadOnly Property DelimiterData As IEnumerable(Of T)
            <DebuggerStepThrough()>
            Get
                Return _DelimiterData
            End Get
        End Property
        Private _DelimiterData As IEnumerable(Of T)

        <DebuggerStepThrough()>
        Public Sub New(ByVal NewSource As IDataBufferSource(Of T), ByVal NewDelimiterData As IEnumerable(Of T))
            _Source = NewSource
            _DelimiterData = NewDelimiterData

            ' An empty delimiter makes this throw ArgumentException, so no buffer exists without
            ' one.
            Delimiter = New DataDelimiter(Of T)(_Source, _DelimiterData)
            CurrentBlock = New DataBlock(Of T)

            ' Subscribed last, so no event reaches SourceDataReceived before Delimiter and
            ' CurrentBlock exist.
            AddHandler _Source.DataReceived, AddressOf SourceDataReceived
        End Sub
        Private Delimiter As DataDelimiter(Of T)
        Private CurrentBlock As DataBlock(Of T)

        <DebuggerStepThrough()> _
        Private Sub SourceDataReceived(ByVal sender As Object, ByVal e As BufferDataReceivedEventArgs(Of T))
            ' Flush may run on another thread than the source's, so both change CurrentBlock and
            ' the match state only under this lock.
            SyncLock Delimiter
                For Each ANewItem In e.Data
                    CurrentBlock.Append(ANewItem)

                    If Delimiter.TryMatchNext(ANewItem) Then
                        Delimiter.Reset()
                        ' Delimiter items were appended like data, so ItemCount of them are cut
                        ' off: block 65 66 13 10 with delimiter 13 10 is emitted as 65 66.
                        CurrentBlock.StripEnd(Delimiter.ItemCount)
                        OnBlockReceived(CurrentBlock)
                        CurrentBlock = New DataBlock(Of T)
                    End If
                Next ANewItem
            End SyncLock
        End Sub


        <DebuggerStepThrough()>
        Public Sub Flush()
            ' Lets the source deliver waiting data through SourceDataReceived before the remainder
            ' is emitted.
            _Source.Flush()

            ' Emits the remaining items that were not followed by a delimiter, including a
            ' partially matched delimiter, whose match then starts over.
            SyncLock Delimiter
                If Not CurrentBlock.Count = 0 Then
                    OnBlockReceived(CurrentBlock)
                    CurrentBlock = New DataBlock(Of T)
                    Delimiter.Reset()
                End If
            End SyncLock
        End Sub
    End Class
End Namespace
