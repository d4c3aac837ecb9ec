Imports System
Imports System.Globalization
Imports System.Text
Imports System.Windows.Data

Namespace Wpf.Converters
  ''' <summary>
  ''' One-way converter from a numeric byte count to text with a unit. Non-numeric input returns
  ''' Binding.DoNothing, which leaves the target unchanged.
  ''' </summary>
  Public Class ByteCountToStringConverter
    Implements IValueConverter

#Region "Enumerations"

    ''' <summary>
    ''' Decimal uses steps of 1000 and the names KB, MB and so on. Binary uses steps of 1024 and
    ''' KiB, MiB. Binary is the default.
    ''' </summary>
    Public Enum ScaleNamingConvention
      [Decimal] = 1
      Binary = 2
    End Enum

#End Region

#Region "Constants"

    ''' <summary>
    ''' Contains the names used for the names of the orders. (Bytes, KiB, MiB, GiB, etc.)
    ''' </summary>
    Private Shared BinaryNames As String() = {"Bytes", "KiB", "MiB", "GiB", "TiB", "PiB", "EiB", "ZiB", "YiB"}
    ''' <summary>
    ''' Contains the names used for the names of the orders. (Bytes, KB, MB, GB, etc.)
    ''' </summary>
    Private Shared DecimalNames As String() = {"Bytes", "KB", "MB", "GB", "TB", "PB", "EB", "ZB", "YB"}

    ''' <summary>
    ''' Contains the Regular Expression to parse the Number from the Name.
    ''' </summary>
    Private Shared ParseRegEx As RegularExpressions.Regex = New RegularExpressions.Regex("(?<Number>[0-9]+)\s*(?<Name>[a-zA-Z]*)")

#End Region

#Region "Fields"

    ''' <summary>
    ''' Contains the naming convention for the scales.
    ''' </summary>
    Private _NamingConvention As ScaleNamingConvention = ScaleNamingConvention.Binary

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets or sets the naming convention for the scales.
    ''' </summary>
    ''' <value>
    ''' The naming convention for the scales.
    ''' </value>
    Public Property NamingConvention As ScaleNamingConvention
      Get
        Return (Me._NamingConvention)
      End Get
      Set(value As ScaleNamingConvention)
        Me._NamingConvention = value
      End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Converts the value.
    ''' </summary>
    ''' <param name="Value">The value produced by the binding source.</param>
    ''' <param name="TargetType">Type of the target.</param>
    ''' <param name="Parameter">The converter parameter to use.</param>
    ''' <param name="Culture">The culture to use in the converter.</param>
    ''' <returns>
    ''' The value to be passed to the binding target.
    ''' </returns>
    Public Function Convert(Value As Object, TargetType As Type, Parameter As Object, Culture As CultureInfo) As Object Implements IValueConverter.Convert
      ' Signed values are split into a sign and a magnitude, so FormatByteCount only handles
      ' ULong. The sign comes back as a leading "-".
      If (TypeOf Value Is SByte) Then
        Dim CastValue As SByte = DirectCast(Value, SByte)
        Dim IsNegative As Boolean = CastValue < 0
        Return (FormatByteCount(CULng(If(IsNegative, -CastValue, CastValue)), IsNegative, Me.NamingConvention))
      ElseIf (TypeOf Value Is Byte) Then
        Dim CastValue As Byte = DirectCast(Value, Byte)
        Return (FormatByteCount(CastValue, False, Me.NamingConvention))
      ElseIf (TypeOf Value Is Short) Then
        Dim CastValue As Short = DirectCast(Value, Short)
        Dim IsNegative As Boolean = CastValue < 0
        Return (FormatByteCount(CULng(If(IsNegative, -CastValue, CastValue)), IsNegative, Me.NamingConvention))
      ElseIf (TypeOf Value Is UShort) Then
        Dim CastValue As UShort = DirectCast(Value, UShort)
        Return (FormatByteCount(CastValue, False, Me.NamingConvention))
      ElseIf (TypeOf Value Is Integer) Then
        Dim CastValue As Integer = DirectCast(Value, Integer)
        Dim IsNegative As Boolean = CastValue < 0
        Return (FormatByteCount(CULng(If(IsNegative, -CastValue, CastValue)), IsNegative, Me.NamingConvention))
      ElseIf (TypeOf Value Is UInteger) Then
        Dim CastValue As UInteger = DirectCast(Value, UInteger)
        Return (FormatByteCount(CastValue, False, Me.NamingConvention))
      ElseIf (TypeOf Value Is Long) Then
        Dim CastValue As Long = DirectCast(Value, Long)
        Dim IsNegative As Boolean = CastValue < 0L
        Return (FormatByteCount(CULng(If(IsNegative, -CastValue, CastValue)), IsNegative, Me.NamingConvention))
      ElseIf (TypeOf Value Is ULong) Then
        Dim CastValue As ULong = DirectCast(Value, ULong)
        Return (FormatByteCount(CastValue, False, Me.NamingConvention))
      ElseIf (TypeOf Value Is Single) Then
        ' Floating values are rounded to whole bytes first. Math.Round rounds halves to even, so
        ' 2.5 gives 2. A value such as -0.4 rounds to zero and is shown without a sign. Magnitudes
        ' above ULong.MaxValue throw OverflowException.
        Dim AbsoluteValue As Double
        Dim Rounded As Double = Math.Round(DirectCast(Value, Single))
        Dim IsNegative As Boolean = Rounded < 0.0
        AbsoluteValue = If(IsNegative, -Rounded, Rounded)
        If AbsoluteValue > ULong.MaxValue Then
          Throw New OverflowException("Der Gleitkommawert ist zu groß.")
        End If
        Return (FormatByteCount(CULng(AbsoluteValue), IsNegative, Me.NamingConvention))
      ElseIf (TypeOf Value Is Double) Then
        Dim AbsoluteValue As Double
        Dim Rounded As Double = Math.Round(DirectCast(Value, Double))
        Dim IsNegative As Boolean = Rounded < 0.0
        AbsoluteValue = If(IsNegative, -Rounded, Rounded)
        If AbsoluteValue > ULong.MaxValue Then
          Throw New OverflowException("Der Gleitkommawert ist zu groß.")
        End If
        Return (FormatByteCount(CULng(AbsoluteValue), IsNegative, Me.NamingConvention))
      ElseIf (TypeOf Value Is Decimal) Then
        Dim AbsoluteValue As Decimal
        Dim Rounded As Decimal = Math.Round(DirectCast(Value, Decimal))
        Dim IsNegative As Boolean = Rounded < 0D
        AbsoluteValue = If(IsNegative, -Rounded, Rounded)
        If AbsoluteValue > ULong.MaxValue Then
          Throw New OverflowException("Der Gleitkommawert ist zu groß.")
        End If
        Return (FormatByteCount(CULng(AbsoluteValue), IsNegative, Me.NamingConvention))
      Else
        Return (Binding.DoNothing)
      End If
    End Function

    ''' <summary>
    ''' Converts the value back.
    ''' </summary>
    ''' <param name="Value">The value that is produced by the binding target.</param>
    ''' <param name="TargetType">Type of the target.</param>
    ''' <param name="Parameter">The converter parameter to use.</param>
    ''' <param name="Culture">The culture to use in the converter.</param>
    ''' <returns>
    ''' The value to be passed to the binding source.
    ''' </returns>
    Public Function ConvertBack(Value As Object, TargetType As Type, Parameter As Object, Culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      ' Text is never parsed back, so the binding source keeps its value.
      Return (Binding.DoNothing)
    End Function

#End Region

#Region "Format"

    ''' <summary>
    ''' Formats the ByteCount into a human readable <see cref="System.String"/>.
    ''' </summary>
    ''' <param name="AbsoluteValue">The absolute value to format.</param>
    ''' <param name="IsNegative">Indicates whether the original value was negative.</param>
    Private Shared Function FormatByteCount(AbsoluteValue As ULong, IsNegative As Boolean, Convention As ScaleNamingConvention) As String
      ' UnitFactor is the factor between two neighbouring units.
      Dim UnitFactor As ULong
      Dim ProcessingScale As String()

      Select Case Convention
        Case ScaleNamingConvention.Decimal
          ProcessingScale = DecimalNames
          UnitFactor = 1000UL
        Case ScaleNamingConvention.Binary
          ProcessingScale = BinaryNames
          UnitFactor = 1024UL
        ' Only the two defined enum values are accepted. Any other integer cast to the enum
        ' throws.
        Case Else
          Throw New NopeException
      End Select

      ' Each step uses integer division and truncates. In binary mode 1536 becomes 1536\1024 = 1,
      ' giving "1 KiB", while 1023 stays "1023 Bytes".
      For Each CurrentName As String In ProcessingScale
        If AbsoluteValue >= UnitFactor Then
          AbsoluteValue \= UnitFactor
          Continue For
        End If
        Return (If(IsNegative, "-", "") & AbsoluteValue.ToString() & " " & CurrentName)
      Next
      ' With nine unit names and a ULong input, the loop always returns before this point.
      ' ULong.MaxValue formats as "15 EiB" in binary mode and "18 EB" in decimal mode.
      Throw New WayTooMuchDataException
    End Function

#End Region

#Region "Classes"

    Friend Class WayTooMuchDataException
      Inherits Exception

      Public Sub New()
        MyBase.New("Wow, Sie haben den Yotta- bzw. Yobi-Bereich überschritten. Wie haben Sie es geschafft, den Überlauf bei Int64 zu umgehen?")
      End Sub

    End Class

#End Region

  End Class
End Namespace
