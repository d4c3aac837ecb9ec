Namespace Wpf

    ''' <summary>
    ''' A dependency names a property which does not exist or cannot serve as a dependency.
    ''' </summary>
    Public Class InvalidDependencyException
        Inherits Exception

        Public Sub New(NewMessage As String)
            MyBase.New(NewMessage)
        End Sub

    End Class

    ''' <summary>
    ''' The declared dependencies of a property lead back to the property itself.
    ''' </summary>
    Public Class RecursionException
        Inherits InvalidDependencyException

        Public Sub New(NewRootName As String, NewPropertyName As String, NewPath As IEnumerable(Of String))
            MyBase.New("Die Abhängigkeiten der Property '" & NewRootName & "' führen über '" & String.Join(" > ", NewPath) & "' zurück zu '" & NewPropertyName & "'.")
        End Sub

    End Class

End Namespace
