Imports System.ComponentModel

Namespace Wpf

    ''' <summary>
    ''' Base class for models and view models: a default implementation of <see cref="INotifyPropertyChanged"/>
    ''' which also raises <see cref="ExtendedPropertyChanged"/> with the old and new value for every change notice.
    ''' </summary>
    Public MustInherit Class NotifyPropertyChanged
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Raised after <see cref="PropertyChanged"/> for every change notice. Plain notices carry Nothing as both values.
        ''' </summary>
        Public Event ExtendedPropertyChanged(sender As Object, e As ExtendedPropertyChangedEventArgs)

        ''' <summary>
        ''' The values handed in by <see cref="OnExtendedPropertyChanged"/> until its notice is raised.
        ''' </summary>
        Private PendingArgs As ExtendedPropertyChangedEventArgs

        Protected Overridable Sub OnPropertyChanged(PropertyName As String)
            Dim e = PendingArgs
            PendingArgs = Nothing
            If e Is Nothing OrElse e.PropertyName <> PropertyName Then e = New ExtendedPropertyChangedEventArgs(PropertyName, Nothing, Nothing)
            RaiseEvent PropertyChanged(Me, e)
            RaiseEvent ExtendedPropertyChanged(Me, e)
        End Sub

        Protected Overridable Sub OnPropertyChanged(ParamArray PropertyNames As String())
            For Each Name In PropertyNames
                OnPropertyChanged(Name)
            Next
        End Sub

        ''' <summary>
        ''' Announces a change with its old and new value. Goes through the overridable <see cref="OnPropertyChanged(String)"/>, so dependency chains fire.
        ''' </summary>
        Protected Sub OnExtendedPropertyChanged(PropertyName As String, OldValue As Object, NewValue As Object)
            PendingArgs = New ExtendedPropertyChangedEventArgs(PropertyName, OldValue, NewValue)
            OnPropertyChanged(PropertyName)
        End Sub

        ''' <summary>
        ''' Sets the field and announces the change when the new value differs. Returns whether it changed.
        ''' </summary>
        Protected Function ExtendedChangeIfDifferent(Of T)(ByRef Field As T, NewValue As T, PropertyName As String) As Boolean
            Dim OldValue As T = Field
            If Not ChangeIfDifferent(Field, NewValue) Then Return False
            OnExtendedPropertyChanged(PropertyName, OldValue, NewValue)
            Return True
        End Function

        ''' <summary>
        ''' Sets the field when the new value differs, without any notice. Returns whether it changed.
        ''' </summary>
        Protected Shared Function ChangeIfDifferent(Of T)(ByRef Field As T, NewValue As T) As Boolean
            If EqualityComparer(Of T).Default.Equals(Field, NewValue) Then Return False
            Field = NewValue
            Return True
        End Function

    End Class

End Namespace
