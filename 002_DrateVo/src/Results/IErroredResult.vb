Namespace Results

    ''' <summary>
    ''' TError isn't declared Out, so an IErroredResult(Of String) is no IErroredResult(Of Object).
    ''' </summary>
    Public Interface IErroredResult(Of TError)
        Inherits IResult
        ReadOnly Property [Error] As TError
    End Interface

End Namespace
