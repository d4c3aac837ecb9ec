' Result carrying a value on success; the parameterless constructor builds a failure with Value
' left at its default.
Namespace Results
    Public Class ValuedResult(Of TValue)
        Inherits Result
        Implements IValuedResult(Of TValue)

        Public ReadOnly Property Value As TValue Implements IValuedResult(Of TValue).Value
            <DebuggerStepThrough()>
            Get
                Return _Value
            End Get
        End Property
        Private _Value As TValue

        <DebuggerStepThrough()>
        Public Sub New()
            MyBase.New(False)
        End Sub

        <DebuggerStepThrough()>
        Public Sub New(ByVal NewValue As TValue)
            MyBase.New(True)
            _Value = NewValue
        End Sub

        ''' <summary>
        ''' One failed instance per closed type, shared by all callers; no member can change it.
        ''' </summary>
        Public Shared ReadOnly Fail As New ValuedResult(Of TValue)
    End Class
End Namespace
