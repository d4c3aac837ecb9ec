''' <summary>
''' Enumerable yielding EnumType's values sorted ascending by underlying value; when EnumType is
''' unset or is not an enum, it yields an empty sequence instead of throwing.
''' </summary>
Public Class EnumValuesList
    Implements System.Collections.IEnumerable

    Public Property EnumType As Type

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        If EnumType Is Nothing OrElse Not EnumType.IsEnum Then Return Enumerable.Empty(Of Object).GetEnumerator()

        Dim result = EnumType.GetEnumValues()
        Array.Sort(result)
        Return result.GetEnumerator()
    End Function
End Class
