' Turns a bound sequence into one display string by joining its items with the Delimiter property,
' which defaults to a comma and a space. Nothing becomes an empty string, a non-enumerable value
' leaves the target untouched, and the reverse direction does nothing.
Imports System.Globalization
Imports System.Windows.Data
Imports DrateVo.Extensions

Namespace Wpf.Converters
  Public Class ListToStringConverter
    Implements IValueConverter

#Region "Properties"

    ''' <summary>
    ''' If this is set to Nothing, String.Join uses an empty separator, so the items run together.
    ''' </summary>
    Private _Delimiter As String = ", "

    ''' <summary>
    ''' Gets or sets the delimiter between the items.
    ''' </summary>
    ''' <value>
    ''' The delimiter.
    ''' </value>
    Public Property Delimiter As String
      Get
        Return (Me._Delimiter)
      End Get
      Set(value As String)
        Me._Delimiter = value
      End Set
    End Property

#End Region

#Region "Methods"

    Public Function Convert(Value As Object, TargetType As Type, Parameter As Object, Culture As CultureInfo) As Object Implements IValueConverter.Convert
      If Value Is Nothing Then
        Return (String.Empty)
      ElseIf (TypeOf (Value) Is IEnumerable) Then
        ' String.Join calls ToString on each item and writes Nothing items as empty text, so an
        ' empty sequence gives an empty string.
        Return (String.Join(Of Object)(Delimiter, DirectCast(Value, IEnumerable).AsTypedEnumerable(Of Object)()))
      Else
        Return (Binding.DoNothing)
      End If
    End Function

    Public Function ConvertBack(Value As Object, TargetType As Type, Parameter As Object, Culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Return (Binding.DoNothing)
    End Function

#End Region

  End Class
End Namespace
