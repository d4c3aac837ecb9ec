' Shows a bound value as text. For non-null values this is Value.ToString(). Nothing is replaced
' by the NullString property, so a missing value can display a chosen placeholder. ConvertBack
' never writes back.
Imports System.Globalization
Imports System.Windows.Data

Namespace Wpf.Converters
  ''' <summary>
  ''' Behelfshaft der Wert null zu einem String konvertiert werden soll.
  ''' </summary>
  Public Class ObjectToStringConverter
    Implements IValueConverter

#Region "Properties"

    Private _NullString As String = ""

    Public Property NullString As String
      Get
        Return (Me._NullString)
      End Get
      Set(value As String)
        Me._NullString = value
      End Set
    End Property

#End Region

#Region "Methods"

    Public Function Convert(Value As Object, TargetType As Type, Parameter As Object, Culture As CultureInfo) As Object Implements IValueConverter.Convert
      If Value Is Nothing Then
        Return (Me.NullString)
      Else
        ' Culture and Parameter are ignored, so numbers and dates follow the current thread
        ' culture rather than the binding's culture.
        Return (Value.ToString())
      End If
    End Function

    Public Function ConvertBack(Value As Object, TargetType As Type, Parameter As Object, Culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Return (Binding.DoNothing)
    End Function

#End Region

  End Class
End Namespace
