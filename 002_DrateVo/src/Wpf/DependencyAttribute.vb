Namespace Wpf

    ''' <summary>
    ''' Marks a property of a <see cref="ViewModelBase"/> whose change notice follows those of the named properties.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True, Inherited:=True)>
    Public Class DependencyAttribute
        Inherits Attribute

        Public ReadOnly Property DependsOn As String()

        Public Sub New(ParamArray NewDependsOn As String())
            _DependsOn = NewDependsOn
        End Sub

    End Class

    ''' <summary>
    ''' Marks a <see cref="DelegateCommand"/> property whose CanExecuteChanged follows the named properties.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True, Inherited:=True)>
    Public Class CommandDependencyAttribute
        Inherits DependencyAttribute

        Public Sub New(ParamArray NewDependsOn As String())
            MyBase.New(NewDependsOn)
        End Sub

    End Class

End Namespace
