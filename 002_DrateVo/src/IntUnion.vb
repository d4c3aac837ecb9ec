' Reinterprets one 8-byte block as signed and unsigned integers of 64, 32, 16 and 8 bits, because
' every field is pinned at an explicit offset in the same storage. Writing through any field
' changes every field that covers the same bytes. Nothing is converted or range-checked: the bits
' are only read back under another type.
Imports System.Runtime.InteropServices

''' <summary>
''' Provides overlapping views of the same 64 bits as integers of different sizes.
''' </summary>
<StructLayout(LayoutKind.Explicit)>
Public Structure IntUnion
    ''' <summary>
    ''' The suffix gives the starting byte, so a field named with _4 covers bytes from offset 4
    ''' upward.
    ''' </summary>
    <FieldOffset(0)> Public Value_Int64_0 As Long
    <FieldOffset(0)> Public Value_UInt64_0 As ULong
    ''' <summary>
    ''' On a little-endian machine, setting Value_Int64_0 to &amp;H100000002 gives Value_Int32_0 = 2
    ''' and Value_Int32_4 = 1.
    ''' </summary>
    <FieldOffset(0)> Public Value_Int32_0 As Integer
    <FieldOffset(4)> Public Value_Int32_4 As Integer
    ''' <summary>
    ''' Shares its bits with Value_Int32_0, so storing -1 there reads back here as 4294967295.
    ''' </summary>
    <FieldOffset(0)> Public Value_UInt32_0 As UInteger
    <FieldOffset(4)> Public Value_UInt32_4 As UInteger
    <FieldOffset(0)> Public Value_Int16_0 As Short
    <FieldOffset(2)> Public Value_Int16_2 As Short
    <FieldOffset(4)> Public Value_Int16_4 As Short
    <FieldOffset(6)> Public Value_Int16_6 As Short
    <FieldOffset(0)> Public Value_UInt16_0 As UShort
    <FieldOffset(2)> Public Value_UInt16_2 As UShort
    <FieldOffset(4)> Public Value_UInt16_4 As UShort
    <FieldOffset(6)> Public Value_UInt16_6 As UShort
    <FieldOffset(0)> Public Value_SByte_0 As SByte
    <FieldOffset(1)> Public Value_SByte_1 As SByte
    <FieldOffset(2)> Public Value_SByte_2 As SByte
    <FieldOffset(3)> Public Value_SByte_3 As SByte
    <FieldOffset(4)> Public Value_SByte_4 As SByte
    <FieldOffset(5)> Public Value_SByte_5 As SByte
    <FieldOffset(6)> Public Value_SByte_6 As SByte
    <FieldOffset(7)> Public Value_SByte_7 As SByte
    ''' <summary>
    ''' Each byte field sees exactly one byte of the block, and Value_SByte_N shares that byte.
    ''' </summary>
    <FieldOffset(0)> Public Value_Byte_0 As Byte
    <FieldOffset(1)> Public Value_Byte_1 As Byte
    <FieldOffset(2)> Public Value_Byte_2 As Byte
    <FieldOffset(3)> Public Value_Byte_3 As Byte
    <FieldOffset(4)> Public Value_Byte_4 As Byte
    <FieldOffset(5)> Public Value_Byte_5 As Byte
    <FieldOffset(6)> Public Value_Byte_6 As Byte
    <FieldOffset(7)> Public Value_Byte_7 As Byte
End Structure
