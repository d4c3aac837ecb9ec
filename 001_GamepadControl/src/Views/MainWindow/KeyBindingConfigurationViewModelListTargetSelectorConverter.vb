' Lets a binding on a list of configuration view models see the underlying KeyBindingConfiguration
' objects instead, by wrapping the list in a selector collection that maps each item to its
' Target.
Imports System.Windows.Data
Imports System.Collections.ObjectModel
Imports GamepadControl.KeyBinding.Configurations
Imports GamepadControl.Views.KeyBindingConfigurationDialog.ViewModels

Namespace Views.MainWindow
Public Class KeyBindingConfigurationViewModelListTargetSelectorConverter
    Implements IValueConverter
    'This converter provides the Target property of every KeyBindingConfigurationViewModel in a KeyBindingConfigurationViewModel list.

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' ReadOnlyObservableCollection does not derive from ObservableCollection, so both are
        ' checked; any other value, Nothing included, returns Binding.DoNothing and the binding
        ' target keeps its value.
        If TypeOf value Is ObservableCollection(Of KeyBindingConfigurationViewModel) Then
            Return New ObservableSelectorCollection(Of KeyBindingConfigurationViewModel, ObservableCollection(Of KeyBindingConfigurationViewModel), KeyBindingConfiguration)(DirectCast(value, ObservableCollection(Of KeyBindingConfigurationViewModel)), Function(i) i.Target)
        ElseIf TypeOf value Is ReadOnlyObservableCollection(Of KeyBindingConfigurationViewModel) Then
            Return New ObservableSelectorCollection(Of KeyBindingConfigurationViewModel, ReadOnlyObservableCollection(Of KeyBindingConfigurationViewModel), KeyBindingConfiguration)(DirectCast(value, ReadOnlyObservableCollection(Of KeyBindingConfigurationViewModel)), Function(i) i.Target)
        Else
            Return Binding.DoNothing
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Returning Binding.DoNothing makes the conversion one-way, so nothing is written back to
        ' the source list.
        Return Binding.DoNothing
    End Function
End Class
End Namespace
