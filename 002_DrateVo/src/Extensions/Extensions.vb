Imports System.Runtime.CompilerServices

Namespace Extensions

    ''' <summary>
    ''' General purpose extensions.
    ''' </summary>
    Public Module Extensions

        ''' <summary>
        ''' Creates an instance of <paramref name="Target"/> by its parameterless constructor.
        ''' </summary>
        <Extension>
        Public Function RunDefaultConstructor(Of T)(Target As Type) As T
            Return DirectCast(Activator.CreateInstance(Target), T)
        End Function

        ''' <summary>
        ''' Runs <paramref name="Action"/> on <paramref name="Target"/> and returns <paramref name="Target"/>, so an instance can be set up inside an expression.
        ''' </summary>
        <Extension>
        Public Function ButAlso(Of T)(Target As T, Action As Action(Of T)) As T
            Action(Target)
            Return Target
        End Function

        <Extension>
        Public Function NullableEquals(Of T As Structure)(Left As T?, Right As T?) As Boolean
            Return Nullable.Equals(Left, Right)
        End Function

        ''' <summary>
        ''' True gives <see cref="Visibility.Visible"/>, False <see cref="Visibility.Collapsed"/>.
        ''' </summary>
        <Extension>
        Public Function ToVisibility(Value As Boolean) As Visibility
            Return If(Value, Visibility.Visible, Visibility.Collapsed)
        End Function

        <Extension>
        Public Function AsTypedEnumerable(Of T)(Target As IEnumerable) As IEnumerable(Of T)
            Return Target.Cast(Of T)()
        End Function

        ''' <summary>
        ''' Parses the name or number of a member of the enum <typeparamref name="T"/>.
        ''' </summary>
        <Extension>
        Public Function ParseToEnum(Of T)(Value As String) As T
            Return DirectCast([Enum].Parse(GetType(T), Value), T)
        End Function

        <Extension>
        Public Function TryParseToEnum(Of T As Structure)(Value As String, ByRef Result As T) As Boolean
            Return [Enum].TryParse(Value, Result)
        End Function

    End Module

End Namespace
