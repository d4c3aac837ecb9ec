' Base result holding only a success flag fixed at construction; the valued and errored results
' derive from it and pass their flag up.
Namespace Results
    Public Class Result
        Implements IResult

        Public ReadOnly Property Success As Boolean Implements IResult.Success
            <DebuggerStepThrough()>
            Get
                Return _Success
            End Get
        End Property
        Private _Success As Boolean

        <DebuggerStepThrough()>
        Public Sub New(ByVal NewSuccess As Boolean)

            _Success = NewSuccess

        End Sub

    End Class
End Namespace
