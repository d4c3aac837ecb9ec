Imports System.IO
Imports DrateVo.Extensions
Imports DrateVo.Streams

''' <summary>
''' Covers the byte-order stream helpers and DataBuffer's splitting of received data at a delimiter.
''' </summary>
Public Class StreamTests

    ''' <summary>
    ''' Stands in for a serial port: the test hands it the received bytes, and it compares them as
    ''' the project's SerialPortDataSource does.
    ''' </summary>
    Private Class ByteSource
        Implements IDataBufferSource(Of Byte)

        Public Event DataReceived As EventHandler(Of BufferDataReceivedEventArgs(Of Byte)) Implements IDataBufferSource(Of Byte).DataReceived
        Public Flushes As Integer
        ''' <summary>
        ''' The port is used only for its CompareData and is never opened.
        ''' </summary>
        Private ReadOnly Port As New SerialPortDataSource(New Ports.SerialPort)

        Public Sub Receive(ParamArray Data As Byte())
            RaiseEvent DataReceived(Me, New BufferDataReceivedEventArgs(Of Byte)(Data))
        End Sub

        Public Sub Flush() Implements IDataBufferSource(Of Byte).Flush
            ' Counts calls so the checks can see that DataBuffer.Flush is forwarded to its source.
            Flushes += 1
        End Sub

        Public Function CompareData(Item1 As Byte, Item2 As Byte) As Boolean Implements IDataBufferSource(Of Byte).CompareData
            Return Port.CompareData(Item1, Item2)
        End Function
    End Class

    <Fact>
    Public Sub NumbersComeBackInBothByteOrders()
        Dim Stream As New MemoryStream
        ' The same values are written once per byte order and then read back in the same sequence,
        ' so each read finds its own bytes.
        For Each Little In {True, False}
            Stream.WriteInt16(-2, Little)
            Stream.WriteUInt16(65535, Little)
            Stream.WriteInt32(-70000, Little)
            Stream.WriteUInt32(4000000000UI, Little)
            Stream.WriteInt64(Long.MinValue + 1, Little)
            Stream.WriteUInt64(ULong.MaxValue - 1, Little)
            Stream.Write(CByte(7))
            Stream.Write(New Byte() {8, 9})
        Next
        Stream.Position = 0
        For Each Little In {True, False}
            Assert.Equal(-2S, Stream.ReadInt16(Little))
            Assert.Equal(65535US, Stream.ReadUInt16(Little))
            Assert.Equal(-70000, Stream.ReadInt32(Little))
            Assert.Equal(4000000000UI, Stream.ReadUInt32(Little))
            Assert.Equal(Long.MinValue + 1, Stream.ReadInt64(Little))
            Assert.Equal(ULong.MaxValue - 1, Stream.ReadUInt64(Little))
            Assert.Equal(7, Stream.Read())
            Assert.Equal(New Byte() {8, 9}, Stream.Read(2))
        Next
        ' Reading past the end throws the project's own EndOfStreamException, not the System.IO
        ' one.
        Assert.Throws(Of Streams.EndOfStreamException)(Function() Stream.Read())
    End Sub

    <Fact>
    Public Sub ByteOrderPlacesTheBytes()
        Dim Stream As New MemoryStream
        ' 513 is 0x0201. Little-endian order writes 1,2 and big-endian writes 2,1, and -2 in
        ' little-endian order is FE FF FF FF.
        Stream.WriteUInt16(513, True)
        Stream.WriteInt16(513, False)
        Stream.WriteInt32(-2, True)
        Assert.Equal(New Byte() {1, 2, 2, 1, &HFE, &HFF, &HFF, &HFF}, Stream.ToArray)
        Stream.Position = 0
        ' 1,2 read big-endian and 2,1 read little-endian both give 0x0102 = 258. FE FF read
        ' big-endian is 0xFEFF = -257, and FF FF is -1.
        Assert.Equal(258, Stream.ReadInt16(False))
        Assert.Equal(258US, Stream.ReadUInt16(True))
        Assert.Equal(-257S, Stream.ReadInt16(False))
        Assert.Equal(-1S, Stream.ReadInt16(True))
    End Sub

    <Fact>
    Public Sub ShortOrEmptyReadsAreRefused()
        Dim Stream As New MemoryStream(New Byte() {1, 2, 3})
        ' A zero count is refused. A four-byte read with only three bytes present hits the end,
        ' and writing a missing array throws ArgumentException.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() Stream.Read(0))
        Assert.Throws(Of Streams.EndOfStreamException)(Function() Stream.ReadInt32(True))
        Assert.Throws(Of ArgumentException)(Sub() Stream.Write(CType(Nothing, Byte())))
    End Sub

    <Fact>
    Public Sub DataBufferSplitsReceivedDataAtTheDelimiter()
        Dim Source As New ByteSource
        Dim Buffer As New DataBuffer(Of Byte)(Source, New Byte() {13, 10})
        Dim Blocks As New List(Of Byte())
        AddHandler Buffer.BlockReceived, Sub(s, e) Blocks.Add(e.Data.ToArray)
        ' 65 ends at the first CR LF. 66,67,13 wait until the 10 in the next receive completes the
        ' delimiter, and 68 is left pending.
        Source.Receive(65, 13, 10, 66, 67, 13)
        Source.Receive(10, 68)
        Assert.Equal({New Byte() {65}, New Byte() {66, 67}}, Blocks)
        ' Flush sends out the pending 68 as a block and flushes the source once.
        Buffer.Flush()
        Assert.Equal(New Byte() {68}, Blocks.Last)
        Assert.Equal(1, Source.Flushes)
        ' A delimiter cut by Flush is not completed by what follows.
        Source.Receive(69, 13)
        Buffer.Flush()
        Source.Receive(10)
        Buffer.Flush()
        ' The first Flush sends 69 together with the half delimiter 13. The later 10 does not
        ' complete it and comes out alone at the next Flush.
        Assert.Equal({New Byte() {69, 13}, New Byte() {10}}, Blocks.Skip(3))
    End Sub

    <Fact>
    Public Sub DelimiterIsFoundAfterAPartialMatch()
        Dim Source As New ByteSource
        Dim Buffer As New DataBuffer(Of Byte)(Source, New Byte() {13, 10})
        Dim Blocks As New List(Of Byte())
        AddHandler Buffer.BlockReceived, Sub(s, e) Blocks.Add(e.Data.ToArray)
        Source.Receive(65, 13, 13, 10, 66, 13, 10, 13, 10)
        ' The second 13 ends a failed match but starts a new one, so 65,13 is one block. Two
        ' delimiters in a row give an empty block.
        Assert.Equal({New Byte() {65, 13}, New Byte() {66}, New Byte() {}}, Blocks)
        Buffer.Flush()
        ' Nothing is pending, so Flush adds no block. An empty delimiter is refused.
        Assert.Equal(3, Blocks.Count)
        Assert.Throws(Of ArgumentException)(Function() New DataBuffer(Of Byte)(Source, New Byte() {}))
    End Sub

End Class
