''' <summary>
''' Enumerates nothing: MoveNext is always False, Current is always Nothing (the default of T),
''' Reset throws NotSupportedException, and Dispose has nothing to release.
''' </summary>
Public Class EmptyEnumerator(Of T)
	Implements IEnumerator(Of T)

	Public ReadOnly Property Current() As T Implements IEnumerator(Of T).Current
		Get
			Return Nothing
		End Get
	End Property

	Private ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
		Get
			Return Nothing
		End Get
	End Property

	Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
		Return False
	End Function

	Public Sub Reset() Implements IEnumerator.Reset
		Throw New NotSupportedException
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
	End Sub
End Class
