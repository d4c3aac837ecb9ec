''' <summary>
''' An <see cref="IEqualityComparer(Of T)"/> made of two delegates.
''' </summary>
Public Class DelegateComparison(Of T)
    Implements IEqualityComparer(Of T)

    Private ReadOnly Comparer As Func(Of T, T, Boolean)
    Private ReadOnly HashCodeFunction As Func(Of T, Integer)

    ''' <summary>
    ''' The two delegates must agree: values that Comparer calls equal need equal hash codes, or
    ''' hashed collections using this comparer miss matches. Neither delegate is checked for Nothing
    ''' here.
    ''' </summary>
    Public Sub New(NewComparer As Func(Of T, T, Boolean), NewHashCodeFunction As Func(Of T, Integer))
        Comparer = NewComparer
        HashCodeFunction = NewHashCodeFunction
    End Sub

    Public Overloads Function Equals(x As T, y As T) As Boolean Implements IEqualityComparer(Of T).Equals
        Return Comparer(x, y)
    End Function

    Public Overloads Function GetHashCode(obj As T) As Integer Implements IEqualityComparer(Of T).GetHashCode
        Return HashCodeFunction(obj)
    End Function

End Class
