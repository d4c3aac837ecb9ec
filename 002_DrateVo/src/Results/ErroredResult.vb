' Result that carries an error of type TError; constructing it with an error marks it as failed.
Namespace Results
    Public Class ErroredResult(Of TError)
        Inherits Result
        Implements IErroredResult(Of TError)

        Public ReadOnly Property [Error] As TError Implements IErroredResult(Of TError).Error
            <DebuggerStepThrough()>
            Get
                Return _Error
            End Get
        End Property
        Private _Error As TError

        <DebuggerStepThrough()> _
        Public Sub New()

            ' Without an error the result counts as successful, and Error keeps the default of
            ' TError.
            MyBase.New(True)

        End Sub


        <DebuggerStepThrough()> _
        Public Sub New(ByVal NewError As TError)

            MyBase.New(False)
            _Error = NewError

        End Sub

    End Class
End Namespace
