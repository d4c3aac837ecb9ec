Namespace Results 'pub !DIR
    ''' <summary>
    ''' Successful only when built with a value; the parameterless constructor marks failure.
    ''' </summary>
    Public Class ValuedResult(Of TValue)
        Inherits Result
        Implements IValuedResult(Of TValue)

        Public ReadOnly Property Value As TValue Implements IValuedResult(Of TValue).Value
            <DebuggerStepThrough()>
            Get
                Return _Value 'pub prp m3t|GEN CRD interface mismatch
            End Get
        End Property
        Private _Value As TValue

        <DebuggerStepThrough()>
        Public Sub New()
            MyBase.New(False) 'cons
        End Sub

        <DebuggerStepThrough()>
        Public Sub New(ByVal NewValue As TValue)
            MyBase.New(True) 'cons
            _Value = NewValue
        End Sub

        ''' <summary>
        ''' One shared failure instance exists per TValue, and it holds the default value.
        ''' </summary>
        Public Shared ReadOnly Fail As New ValuedResult(Of TValue)
    End Class
End Namespace
