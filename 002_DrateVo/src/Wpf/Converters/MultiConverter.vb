Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Windows.Data

Namespace Wpf.Converters
  ''' <summary>
  ''' Enables the pipelining of converters to form more complicated conversions.
  ''' </summary>
  Public Class MultiConverter
    Inherits List(Of IValueConverter)
    Implements IValueConverter

#Region "Methods"

    ''' <summary>
    ''' Modifies the source data before passing it to the target for display in the UI.
    ''' </summary>
    ''' <returns>
    ''' The value to be passed to the target dependency property.
    ''' </returns>
    ''' <param name="value">The source data being passed to the target.</param>
    ''' <param name="targetType">The <see cref="System.Type" /> of data expected by the target dependency property.</param>
    ''' <param name="parameter">An optional parameter to be used in the converter logic.</param>
    ''' <param name="culture">The culture of the conversion.</param>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      ' Converters run in list order, and each one receives the previous result. An empty list
      ' returns value unchanged. Every stage gets the same targetType and parameter, including the
      ' intermediate ones.
      Return (Me.Aggregate(value, Function(i As Object, j As IValueConverter) j.Convert(i, targetType, parameter, culture)))
    End Function

    ''' <summary>
    ''' Modifies the target data before passing it to the source object.  This method is called only in
    ''' <see cref="System.Windows.Data.BindingMode.TwoWay" /> bindings.
    ''' </summary>
    ''' <returns>
    ''' The value to be passed to the source object.
    ''' </returns>
    ''' <param name="value">The target data being passed to the source.</param>
    ''' <param name="targetType">The <see cref="System.Type" /> of data expected by the source object.</param>
    ''' <param name="parameter">An optional parameter to be used in the converter logic.</param>
    ''' <param name="culture">The culture of the conversion.</param>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      ' Conversion back walks the list in reverse, mirroring Convert. AsEnumerable selects the
      ' LINQ Reverse, which leaves the list itself unchanged. A Binding.DoNothing from one stage
      ' is handed to the next as its input.
      Return (Me.AsEnumerable().Reverse().Aggregate(value, Function(i As Object, j As IValueConverter) j.ConvertBack(i, targetType, parameter, culture)))
    End Function

#End Region

  End Class
End Namespace
