' Result that holds a value on success or an error on failure, chosen by the constructor used; the
' field not chosen keeps its type's default.
Namespace Results
    Public Class ValuedErroredResult(Of TValue, TError)
        Inherits Result
        Implements IValuedResult(Of TValue)
        Implements IErroredResult(Of TError)

        Public ReadOnly Property Value As TValue Implements IValuedResult(Of TValue).Value
            <DebuggerStepThrough()>
            Get
                Return _Value
            End Get
        End Property
        Private _Value As TValue

        Public ReadOnly Property [Error] As TError Implements IErroredResult(Of TError).Error
            <DebuggerStepThrough()>
            Get
                Return _Error
            End Get
        End Property
        Private _Error As TError

        <DebuggerStepThrough()>
        Public Sub New(ByVal NewValue As TValue)

            MyBase.New(True)
            _Value = NewValue

        End Sub

        <DebuggerStepThrough()>
        Public Sub New(ByVal NewError As TError)

            MyBase.New(False)
            _Error = NewError

        End Sub

        ''' <remarks>In dieser Überladung ist die Parameter-Definition nur ein Ausweg, da der eine Überladungs-Typ in jedem Fall gültig ist. Variablenname und
        ''' Verhalten sind arbiträr.</remarks>
        <DebuggerStepThrough()>
        Public Sub New(ByVal Undefined As Object, ByVal Success As Boolean)

            ' Lets callers state the outcome when TValue and TError are the same type, where the
            ' one-argument constructors would be ambiguous. Success picks the field, and
            ' DirectCast throws InvalidCastException if the object is not of that type, e.g. a
            ' String for an Integer TValue.
            MyBase.New(Success)

            If Success Then
                _Value = DirectCast(Undefined, TValue)
            Else
                _Error = DirectCast(Undefined, TError)
            End If

        End Sub

    End Class
End Namespace
