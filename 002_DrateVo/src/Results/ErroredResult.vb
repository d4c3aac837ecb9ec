Namespace Results 'pub !DIR
    ''' <summary>
    ''' The parameterless constructor marks success with no error. Passing an error marks failure,
    ''' even when that error is Nothing.
    ''' </summary>
    Public Class ErroredResult(Of TError)
        Inherits Result
        Implements IErroredResult(Of TError)

        Public ReadOnly Property [Error] As TError Implements IErroredResult(Of TError).Error
            <DebuggerStepThrough()>
            Get
                Return _Error 'pub prp
            End Get
        End Property
        Private _Error As TError

        <DebuggerStepThrough()> _
        Public Sub New() 'pub con

            MyBase.New(True) 'm3t|GEN CRD interface mismatch

        End Sub


        <DebuggerStepThrough()> _
        Public Sub New(ByVal NewError As TError) 'pub con

            MyBase.New(False) 'm3t|GEN CRD interface mismatch
            _Error = NewError

        End Sub

    End Class
End Namespace
