Namespace Wpf

    ''' <summary>
    ''' A dependency names a property which does not exist or cannot serve as a dependency.
    ''' </summary>
    Public Class InvalidDependencyException
        Inherits Exception

        Public Sub New(Message As String)
            MyBase.New(Message)
        End Sub

    End Class

    ''' <summary>
    ''' The declared dependencies of a property lead back to the property itself.
    ''' </summary>
    Public Class RecursionException
        Inherits InvalidDependencyException

        Public ReadOnly Property RootName As String
        Public ReadOnly Property PropertyName As String
        Public ReadOnly Property Path As String()

        Public Sub New(RootName As String, PropertyName As String, Path As IEnumerable(Of String))
            MyBase.New("Die Abhängigkeiten der Property '" & RootName & "' führen über '" & String.Join(" > ", Path) & "' zurück zu '" & PropertyName & "'.")
            Me.RootName = RootName
            Me.PropertyName = PropertyName
            Me.Path = Path.ToArray
        End Sub

    End Class

End Namespace
