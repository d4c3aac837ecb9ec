' Decides between Visible and Collapsed for any bound value. Booleans are used directly, value
' types always count as shown, strings count only when non-empty, and other references count only
' when not Nothing. Invert reverses the decision before it is mapped to Visibility.
Imports System
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Wpf.Converters
  Public Class ObjectToVisibilityConverter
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
        Result = True
      ElseIf TypeOf Value Is String Then
        Result = Not (String.IsNullOrEmpty(DirectCast(Value, String)))
      Else
        Result = Not (Value Is Nothing)
      End If
      If (Result Xor Me.Invert) Then
        Return (Visibility.Visible)
      Else
        ' Collapsed is used rather than Hidden, so the element also gives up its layout space.
        Return (Visibility.Collapsed)
      End If
    End Function

    Public Function ConvertBack(Value As Object, TargetType As Type, Parameter As Object, Culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Return (Binding.DoNothing)
    End Function

  End Class
End Namespace
