' Turns a bound string into True when it has at least one character and False when it is empty.
Imports System.Globalization
Imports System.Windows.Data

Namespace Wpf.Converters
  ''' <summary>
  ''' Creates a boolean value from a string.
  ''' </summary>
  Public Class StringToBooleanConverter
    Implements IValueConverter

#Region "Methods"

    Public Function Convert(Value As Object, TargetType As Type, Parameter As Object, Culture As CultureInfo) As Object Implements IValueConverter.Convert
      ' Nothing fails this TypeOf test and yields DoNothing, so the target keeps its previous
      ' value instead of becoming False.
      If TypeOf Value Is String Then
        Return (Not (String.IsNullOrEmpty(CType(Value, String))))
      End If
      Return (Binding.DoNothing)
    End Function

    Public Function ConvertBack(Value As Object, TargetType As Type, Parameter As Object, Culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Return (Binding.DoNothing)
    End Function

#End Region

  End Class
End Namespace
