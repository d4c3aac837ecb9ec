' Hands any enum value to Helpers.EnumToUnderlyingType and returns whatever that gives back. Any
' other value, including Nothing, fails the TypeOf test and yields Binding.DoNothing. ConvertBack
' never writes back to the source.
Imports System
Imports System.Globalization
Imports System.Windows.Data

Namespace Wpf.Converters
  Public Class EnumToUnderlyingTypeConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      If Not (TypeOf value Is [Enum]) Then
        Return (Binding.DoNothing)
      End If
      Return (Helpers.EnumToUnderlyingType(DirectCast(value, [Enum])))
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Return (Binding.DoNothing)
    End Function
  End Class
End Namespace
