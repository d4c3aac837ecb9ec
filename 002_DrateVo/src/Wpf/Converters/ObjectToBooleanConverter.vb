' Maps any bound value to a Boolean. Booleans pass through, every other value type counts as True,
' and references count as True unless they are Nothing. Invert flips the outcome afterwards.
Imports System.Globalization
Imports System.Windows.Data

Namespace Wpf.Converters
  Public Class ObjectToBooleanConverter
    Implements IValueConverter

#Region "Properties"

    Private _Invert As Boolean = False

    Public Property Invert As Boolean
      Get
        Return (Me._Invert)
      End Get
      Set(value As Boolean)
        Me._Invert = value
      End Set
    End Property

#End Region

    Public Function Convert(Value As Object, TargetType As Type, Parameter As Object, Culture As CultureInfo) As Object Implements IValueConverter.Convert
      Dim Result As Boolean
      If TypeOf Value Is Boolean Then
        Result = CBool(Value)
      ElseIf TypeOf (Value) Is ValueType Then
        ' Value types can never be Nothing, so 0 or a default struct still counts as present.
        Result = True
      Else
        Result = Not (Value Is Nothing)
      End If
      ' Xor negates only when Invert is True; for example, Nothing with Invert set returns True.
      Return (Result Xor Me.Invert)
    End Function

    Public Function ConvertBack(Value As Object, TargetType As Type, Parameter As Object, Culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Return (Binding.DoNothing)
    End Function

  End Class
End Namespace
