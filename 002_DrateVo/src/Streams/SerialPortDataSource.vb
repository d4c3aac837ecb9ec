Imports System.IO.Ports

Namespace Streams
    ''' <summary>
    ''' Feeds bytes from a SerialPort into a DataBuffer.
    ''' </summary>
    Public Class SerialPortDataSource
        Implements IDataBufferSource(Of Byte)

        Public Event DataReceived As EventHandler(Of BufferDataReceivedEventArgs(Of Byte)) Implements IDataBufferSource(Of Byte).DataReceived

        Public ReadOnly Property Port As SerialPort
            <DebuggerStepThrough()>
            Get
                Return _Port
            End Get
        End Property
        Private _Port As SerialPort

        <DebuggerStepThrough()>
        Public Sub New(ByVal NewPort As SerialPort)
            If NewPort Is Nothing Then Throw New ArgumentNullException("NewPort")

            _Port = NewPort

            ' SerialPort raises DataReceived on a secondary thread, so DataReceived here fires
            ' there too.
            AddHandler _Port.DataReceived, AddressOf PortDataReceived
        End Sub

        <DebuggerStepThrough()>
        Private Sub PortDataReceived(sender As Object, e As SerialDataReceivedEventArgs)
            ReadPortBytes()
        End Sub
        <DebuggerStepThrough()>
        Private Sub ReadPortBytes()
            If Not _Port.BytesToRead = 0 Then
                'Es wurde eine Serial-Port-Exception "Puffer zu klein" bemerkt. Diese trat auf, wenn der Empfangspuffer bereits mit genau
                'so vielen oder mehr Bytes, wie an Port.BytesToRead zurückgegeben, gefüllt ist, selbst wenn man dann alle auf einmal ausliest.
                'Ursache: Es kann jederzeit ein neues Bit nachgeschoben werden. Vor allem bei größeren Geschwindigkeitsunterschieden ist damit
                'zu rechnen, dass immer ein weiteres Bit am Puffer vorbeikommt. Also ist es nicht möglich, mehr als eins unter Verlusten zu
                'lesen. Daher wurde der Puffer jetzt lückenlos ausgelesen, um solche Fehler zu vermeiden.
                Dim Buffer(0 To _Port.BytesToRead - 1) As Byte
                ' Read can return fewer bytes than requested.
                Dim ReadCount As Integer = _Port.Read(Buffer, 0, Buffer.Length)
                ' Trims the buffer so the event carries only the bytes actually read.
                If ReadCount < Buffer.Length Then ReDim Preserve Buffer(0 To ReadCount - 1)

                RaiseEvent DataReceived(Me, New BufferDataReceivedEventArgs(Of Byte)(Buffer))
            End If
        End Sub

        <DebuggerStepThrough()>
        Public Sub Flush() Implements IDataBufferSource(Of Byte).Flush
            ' Reads whatever is pending right now on the calling thread.
            ReadPortBytes()
        End Sub

        <DebuggerStepThrough()>
        Public Function CompareData(ByVal Item1 As Byte, ByVal Item2 As Byte) As Boolean Implements IDataBufferSource(Of Byte).CompareData
            ' Plain byte equality.
            Return Item1 = Item2
        End Function
    End Class
End Namespace
