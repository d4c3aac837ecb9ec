''' <summary>
''' An <see cref="IEnumerable(Of T)"/> whose enumerators come from a delegate.
''' </summary>
Public Class DelegateEnumerable(Of T)
    Implements IEnumerable(Of T)

    ''' <summary>
    ''' The factory is called anew on each GetEnumerator, so each For Each gets whatever enumerator
    ''' the factory returns at that time.
    ''' </summary>
    Private ReadOnly EnumeratorFactory As Func(Of IEnumerator(Of T))

    Public Sub New(NewEnumeratorFactory As Func(Of IEnumerator(Of T)))
        EnumeratorFactory = NewEnumeratorFactory
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return EnumeratorFactory()
    End Function

    ''' <summary>
    ''' The non-generic path goes through the generic one, so it calls the factory too.
    ''' </summary>
    Private Function GetEnumerator_NonGeneric() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

End Class

''' <summary>
''' An <see cref="IEnumerator(Of T)"/> made of delegates for Current, MoveNext and Dispose. Reset is not supported.
''' </summary>
Public Class DelegateEnumerator(Of T)
    Implements IEnumerator(Of T)

    Private ReadOnly CurrentFunction As Func(Of T)
    Private ReadOnly MoveNextFunction As Func(Of Boolean)
    Private ReadOnly DisposeAction As Action

    ''' <summary>
    ''' No delegate is checked here, and a Nothing one fails only when its member is used.
    ''' </summary>
    Public Sub New(NewCurrentFunction As Func(Of T), NewMoveNextFunction As Func(Of Boolean), NewDisposeAction As Action)
        CurrentFunction = NewCurrentFunction
        MoveNextFunction = NewMoveNextFunction
        DisposeAction = NewDisposeAction
    End Sub

    Public ReadOnly Property Current As T Implements IEnumerator(Of T).Current
        Get
            ' Nothing is cached: each read of Current calls the function again.
            Return CurrentFunction()
        End Get
    End Property

    Private ReadOnly Property Current_NonGeneric As Object Implements IEnumerator.Current
        Get
            Return Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Return MoveNextFunction()
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        ' This always throws, so to enumerate again get a fresh enumerator from GetEnumerator.
        Throw New NotSupportedException
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The action runs on every call, and For Each calls Dispose once when the loop ends, early
        ' exits included.
        DisposeAction()
    End Sub

End Class
