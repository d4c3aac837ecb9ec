Namespace Results

    ''' <summary>
    ''' TValue isn't declared Out, so an IValuedResult(Of String) is no IValuedResult(Of Object).
    ''' </summary>
    Public Interface IValuedResult(Of TValue)
        Inherits IResult
        ReadOnly Property Value As TValue
    End Interface

End Namespace
