' Converts a bound Integer to a Visibility: non-zero maps to ToVisibility(True) and zero to
' ToVisibility(False). Any value that is not a boxed Integer, including Long, Short or Nothing,
' returns Binding.DoNothing, so the target keeps its current value. ConvertBack also does nothing,
' so the binding works one way only.
Imports DrateVo.Extensions

Namespace Views.MultiActionSelectorWindow
    Public Class NonZeroToVisibilityConverter
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            If TypeOf (value) IsNot Integer Then Return System.Windows.Data.Binding.DoNothing

            Dim SourceData = CInt(value)
            Return (SourceData <> 0).ToVisibility()
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return System.Windows.Data.Binding.DoNothing
        End Function
    End Class
End Namespace
