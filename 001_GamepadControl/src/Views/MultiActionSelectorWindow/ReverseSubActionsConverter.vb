' Gives a binding a reversed view of a list of sub-action view models. It accepts an
' ObservableCollection or a ReadOnlyObservableCollection of MultiActionSubActionViewModel and
' wraps it in an ObservableReverseCollection typed by that exact source type. Anything else
' returns Binding.DoNothing, including Nothing (because TypeOf Nothing tests False) and a
' collection of any other element type. ConvertBack also does nothing, so the reversed list is
' display-only from the binding's side.
Namespace Views.MultiActionSelectorWindow
    Public Class ReverseSubActionsConverter
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            ' The two accepted types do not inherit from each other, so the order of these checks
            ' does not change which branch runs.
            If TypeOf value Is System.Collections.ObjectModel.ObservableCollection(Of MultiActionSubActionViewModel) Then
                Dim SourceData = CType(value, System.Collections.ObjectModel.ObservableCollection(Of MultiActionSubActionViewModel))
                Return New ObservableReverseCollection(Of MultiActionSubActionViewModel, System.Collections.ObjectModel.ObservableCollection(Of MultiActionSubActionViewModel))(SourceData)
            ElseIf TypeOf value Is System.Collections.ObjectModel.ReadOnlyObservableCollection(Of MultiActionSubActionViewModel) Then
                Dim SourceData = CType(value, System.Collections.ObjectModel.ReadOnlyObservableCollection(Of MultiActionSubActionViewModel))
                Return New ObservableReverseCollection(Of MultiActionSubActionViewModel, System.Collections.ObjectModel.ReadOnlyObservableCollection(Of MultiActionSubActionViewModel))(SourceData)
            Else
                Return System.Windows.Data.Binding.DoNothing
            End If
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return System.Windows.Data.Binding.DoNothing
        End Function
    End Class
End Namespace
