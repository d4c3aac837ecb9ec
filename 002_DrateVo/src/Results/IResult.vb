Namespace Results

    ''' <summary>
    ''' A result of an operation.
    ''' </summary>
    Public Interface IResult
        ''' <summary>
        ''' This is the only member; anything else a result carries belongs to implementing types.
        ''' </summary>
        ReadOnly Property Success As Boolean
    End Interface

End Namespace
