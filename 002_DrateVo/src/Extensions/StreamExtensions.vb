Imports System.IO

Namespace Extensions

    ''' <summary>
    ''' Extension methods for raw bytes and fixed-size integers. Every number read or write takes
    ''' the byte order as an argument, and nothing defaults to the machine order.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Public Module StreamExtensions
#Region "Writing bytes"
        ''' <summary>
        ''' Schreibt das Byte in den Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, auf welchem der Vorgang durchgeführt werden soll.</param>
        ''' <param name="Value">Das zu schreibende Byte.</param>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub Write(ByVal Target As Stream, ByVal Value As Byte)
            ' Wraps the byte in a one-element array, since Stream.Write only takes arrays.
            Target.Write({Value}, 0, 1)
        End Sub

        ''' <summary>
        ''' Schreibt die Bytes in den Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, auf welchem der Vorgang durchgeführt werden soll.</param>
        ''' <param name="Bytes">Das zu schreibende Byte-Array.</param>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub Write(ByVal Target As Stream, ByVal Bytes() As Byte)
            ' A null array throws ArgumentException before the stream is touched.
            If Bytes Is Nothing Then Throw New ArgumentException("Das Array ist null.", "Bytes")
            Target.Write(Bytes, 0, Bytes.Length)
        End Sub
#End Region

#Region "Reading bytes"
        ''' <summary>
        ''' Liest ein einzelnes Byte aus dem Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, welcher ein Byte beinhaltet.</param>
        ''' <returns>Das ausgelesene Byte.</returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Read(ByVal Target As Stream) As Byte
            Dim Buffer(0) As Byte
            ' Stream.Read returns 0 at the end of the stream, and that becomes an
            ' EndOfStreamException instead of a value.
            Dim BytesRead As Integer = Target.Read(Buffer, 0, 1)
            If BytesRead <> 1 Then Throw New DrateVo.Streams.EndOfStreamException("Es konnte kein Byte aus dem Stream gelesen werden.")
            Return Buffer(0)
        End Function

        ''' <summary>
        ''' Liest die angegebene Menge an Bytes aus dem Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, welcher die Bytes beinhaltet.</param>
        ''' <param name="ByteCount">Die Anzahl an Bytes, welche gelesen werden muss.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Read(ByVal Target As Stream, ByVal ByteCount As Integer) As Byte()
            ' Zero is rejected too, so callers cannot ask for an empty read.
            If ByteCount <= 0 Then Throw New ArgumentOutOfRangeException("ByteCount", ByteCount, "ByteCount darf nicht 0 oder negativ sein.")
            Dim Buffer(0 To ByteCount - 1) As Byte
            ' Only one Read call is made, so any short read throws, not only one at the end of the
            ' stream. Bytes already read are consumed either way.
            Dim BytesRead As Integer = Target.Read(Buffer, 0, ByteCount)
            If BytesRead <> ByteCount Then Throw New DrateVo.Streams.EndOfStreamException("Die Anzahl an gelesenen Bytes (" & BytesRead.ToString & ") stimmt nicht mit der angegebenen Anzahl (" & ByteCount.ToString & ") überein.")
            Return Buffer
        End Function
#End Region

#Region "Reading numbers"
        ''' <summary>
        ''' Liest eine signed 16-Bit-Ganzzahl aus dem Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, welcher die Bytes beinhaltet.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadInt16(ByVal Target As Stream, ByVal LittleEndian As Boolean) As Int16
            Return CShort(CombineBytesSigned(Target, 2, LittleEndian))
        End Function

        ''' <summary>
        ''' Liest eine unsigned 16-Bit-Ganzzahl aus dem Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, welcher die Bytes beinhaltet.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadUInt16(ByVal Target As Stream, ByVal LittleEndian As Boolean) As UInt16
            ' Combined as ULong, so all 16 bits arrive unchanged.
            Return CUShort(CombineBytesUnsigned(Target, 2, LittleEndian))
        End Function

        ''' <summary>
        ''' Liest eine signed 32-Bit-Ganzzahl aus dem Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, welcher die Bytes beinhaltet.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadInt32(ByVal Target As Stream, ByVal LittleEndian As Boolean) As Int32
            Return CInt(CombineBytesSigned(Target, 4, LittleEndian))
        End Function

        ''' <summary>
        ''' Liest eine unsigned 32-Bit-Ganzzahl aus dem Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, welcher die Bytes beinhaltet.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadUInt32(ByVal Target As Stream, ByVal LittleEndian As Boolean) As UInt32
            Return CUInt(CombineBytesUnsigned(Target, 4, LittleEndian))
        End Function

        ''' <summary>
        ''' Liest eine signed 64-Bit-Ganzzahl aus dem Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, welcher die Bytes beinhaltet.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadInt64(ByVal Target As Stream, ByVal LittleEndian As Boolean) As Int64
            ' The 64 bits of the combined Long are returned unchanged.
            Return CombineBytesSigned(Target, 8, LittleEndian)
        End Function

        ''' <summary>
        ''' Liest eine unsigned 64-Bit-Ganzzahl aus dem Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, welcher die Bytes beinhaltet.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadUInt64(ByVal Target As Stream, ByVal LittleEndian As Boolean) As UInt64
            Return CombineBytesUnsigned(Target, 8, LittleEndian)
        End Function

        ''' <summary>
        ''' Kopiert die nächsten Bytes aus dem Stream und kombiniert sie zu einer Zahl basierend auf der Byte-Order.
        ''' </summary>
        ''' <param name="SourceStream">Der Stream, welcher die Bytes beinhaltet.</param>
        ''' <param name="Count">Die Anzahl an Bytes, welche zur Zahl zusammengepackt werden muss.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <returns>Die zusammengesetzte Zahl.</returns>
        ''' <remarks></remarks>
        Private Function CombineBytesSigned(ByVal SourceStream As Stream, ByVal Count As Integer, ByVal LittleEndian As Boolean) As Long
            ' Reads exactly Count bytes or throws, so a partial number is never returned.
            Dim Bytes() As Byte = Read(SourceStream, Count)
            Dim Result As Long = 0
            For i As Integer = 0 To Count - 1
                ' Byte i goes to bit position i*8 in little-endian order and (Count-1-i)*8 in
                ' big-endian order. Example: bytes 01 02 give 513 little-endian and 258
                ' big-endian. With Count 8 the last shifted byte fills the top 8 bits, sign bit
                ' included.
                Result = Result Or (CLng(Bytes(i) And &HFFUL) << (If(LittleEndian, i, Count - 1 - i) * 8))
            Next
            ' Shifting the top byte up to bit 63 and arithmetically back spreads its sign bit, so
            ' FE FF as Int16 gives -2. With Count 8 the shift is 0.
            Return (Result << (64 - Count * 8)) >> (64 - Count * 8)
        End Function

        ''' <summary>
        ''' Kopiert die nächsten Bytes aus dem Stream und kombiniert sie zu einer Zahl basierend auf der Byte-Order.
        ''' </summary>
        ''' <param name="SourceStream">Der Stream, welcher die Bytes beinhaltet.</param>
        ''' <param name="Count">Die Anzahl an Bytes, welche zur Zahl zusammengepackt werden muss.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <returns>Die zusammengesetzte Zahl.</returns>
        ''' <remarks></remarks>
        Private Function CombineBytesUnsigned(ByVal SourceStream As Stream, ByVal Count As Integer, ByVal LittleEndian As Boolean) As ULong
            Dim Bytes() As Byte = Read(SourceStream, Count)
            Dim Result As ULong = 0
            For i As Integer = 0 To Count - 1
                ' Same layout as the signed version. The mask widens each byte to ULong before
                ' shifting, so no bits are lost for Count 8.
                Result = Result Or ((Bytes(i) And &HFFUL) << (If(LittleEndian, i, Count - 1 - i) * 8))
            Next
            Return Result
        End Function
#End Region

#Region "Writing numbers"
        ''' <summary>
        ''' Schreibt eine signed 16-Bit-Ganzzahl in den Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, auf welchem der Vorgang durchgeführt werden soll.</param>
        ''' <param name="Value">Die ganze Zahl.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub WriteInt16(ByVal Target As Stream, ByVal Value As Int16, ByVal LittleEndian As Boolean)
            ' Widened to Long, and the writer keeps only the low Count bytes.
            WriteBytesSigned(Target, Value, 2, LittleEndian)
        End Sub

        ''' <summary>
        ''' Schreibt eine unsigned 16-Bit-Ganzzahl in den Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, auf welchem der Vorgang durchgeführt werden soll.</param>
        ''' <param name="Value">Die ganze Zahl.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub WriteUInt16(ByVal Target As Stream, ByVal Value As UInt16, ByVal LittleEndian As Boolean)
            WriteBytesUnsigned(Target, Value, 2, LittleEndian)
        End Sub

        ''' <summary>
        ''' Schreibt eine signed 32-Bit-Ganzzahl in den Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, auf welchem der Vorgang durchgeführt werden soll.</param>
        ''' <param name="Value">Die ganze Zahl.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub WriteInt32(ByVal Target As Stream, ByVal Value As Int32, ByVal LittleEndian As Boolean)
            WriteBytesSigned(Target, Value, 4, LittleEndian)
        End Sub

        ''' <summary>
        ''' Schreibt eine unsigned 32-Bit-Ganzzahl in den Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, auf welchem der Vorgang durchgeführt werden soll.</param>
        ''' <param name="Value">Die ganze Zahl.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub WriteUInt32(ByVal Target As Stream, ByVal Value As UInt32, ByVal LittleEndian As Boolean)
            WriteBytesUnsigned(Target, Value, 4, LittleEndian)
        End Sub

        ''' <summary>
        ''' Schreibt eine signed 64-Bit-Ganzzahl in den Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, auf welchem der Vorgang durchgeführt werden soll.</param>
        ''' <param name="Value">Die ganze Zahl.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub WriteInt64(ByVal Target As Stream, ByVal Value As Int64, ByVal LittleEndian As Boolean)
            WriteBytesSigned(Target, Value, 8, LittleEndian)
        End Sub

        ''' <summary>
        ''' Schreibt eine unsigned 64-Bit-Ganzzahl in den Stream.
        ''' </summary>
        ''' <param name="Target">Der Stream, auf welchem der Vorgang durchgeführt werden soll.</param>
        ''' <param name="Value">Die ganze Zahl.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub WriteUInt64(ByVal Target As Stream, ByVal Value As UInt64, ByVal LittleEndian As Boolean)
            WriteBytesUnsigned(Target, Value, 8, LittleEndian)
        End Sub

        ''' <summary>
        ''' Teilt die angegebene Zahl in einzelnen Bytes auf und schreibt diese in den Stream.
        ''' </summary>
        ''' <param name="TargetStream">Der Stream, auf welchem der Vorgang durchgeführt werden soll.</param>
        ''' <param name="Value">Die zu kopierende Zahl.</param>
        ''' <param name="Count">Die Anzahl an Bytes, welcher die Zahl benötigt.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <remarks></remarks>
        Private Sub WriteBytesSigned(ByVal TargetStream As Stream, ByVal Value As Long, ByVal Count As Integer, ByVal LittleEndian As Boolean)
            Dim Bytes(0 To Count - 1) As Byte
            For i As Integer = 0 To Count - 1
                ' Arithmetic shift keeps the sign, so -2 written as Int16 little-endian gives FE
                ' FF. Bytes above Count are dropped.
                Bytes(i) = CByte((Value >> (If(LittleEndian, i, Count - 1 - i) * 8)) And &HFFL)
            Next
            TargetStream.Write(Bytes, 0, Count)
        End Sub

        ''' <summary>
        ''' Teilt die angegebene Zahl in einzelnen Bytes auf und schreibt diese in den Stream.
        ''' </summary>
        ''' <param name="TargetStream">Der Stream, auf welchem der Vorgang durchgeführt werden soll.</param>
        ''' <param name="Value">Die zu kopierende Zahl.</param>
        ''' <param name="Count">Die Anzahl an Bytes, welcher die Zahl benötigt.</param>
        ''' <param name="LittleEndian">Stellt die Byte-Order-Reihenfolge dar.</param>
        ''' <remarks></remarks>
        Private Sub WriteBytesUnsigned(ByVal TargetStream As Stream, ByVal Value As ULong, ByVal Count As Integer, ByVal LittleEndian As Boolean)
            Dim Bytes(0 To Count - 1) As Byte
            For i As Integer = 0 To Count - 1
                ' Example: 513 with Count 2 gives 01 02 little-endian and 02 01 big-endian.
                Bytes(i) = CByte((Value >> (If(LittleEndian, i, Count - 1 - i) * 8)) And &HFFUL)
            Next
            TargetStream.Write(Bytes, 0, Count)
        End Sub
#End Region

    End Module

End Namespace
