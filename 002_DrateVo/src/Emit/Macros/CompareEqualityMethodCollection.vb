' Looks up a scratch local for an IL generator among the entries in AllFields, matching by
' generator, and otherwise declares a fresh local of the requested type on that generator. Entries
' hold only weak references.
Imports System.Reflection.Emit
Namespace Emit.Macros
Friend Class CompareEqualityMethodCollection

	Protected Shared AllFields As New List(Of Field)

	<DebuggerStepThrough()> _
	Private Shared _
	  Function TryFind(ByVal Generator As ILGenerator, ByRef Result As Field) As Boolean
		For Each _Field As Field In AllFields
			' Entries whose generator or local has already been collected are passed over, since
			' their Target would be Nothing.
			If _Field.GeneratorReference.IsAlive AndAlso _Field.TargetLocal.IsAlive Then
				' Matching is by reference identity of the generator alone; the type of the stored
				' local is not compared with any requested type.
				If _Field.GeneratorReference.Target Is Generator Then
					Result = _Field
					Return True
				End If
			End If
		Next
		Return False
	End Function

	<DebuggerStepThrough()> _
	Public Shared _
	  Function GetField(ByVal Generator As ILGenerator, ByVal TargetType As Type) As Field
		Dim Result As New Field
		If Not (TryFind(Generator, Result)) Then
			' The new entry wraps the generator and a freshly declared local of TargetType in weak
			' references and is returned to the caller.
			Result = New Field(New WeakReference(Of ILGenerator)(Generator), New WeakReference(Of LocalBuilder)(Generator.DeclareLocal(TargetType)))
		End If
		Return Result
	End Function

	Public Structure Field
		<DebuggerStepThrough()> _
		Public Sub New( _
		  ByVal NewGeneratorReference As WeakReference(Of ILGenerator), _
		  ByVal NewTargetLocal As WeakReference(Of LocalBuilder))
			GeneratorReference = NewGeneratorReference
			TargetLocal = NewTargetLocal
		End Sub

		Public GeneratorReference As WeakReference(Of ILGenerator)
		Public TargetLocal As WeakReference(Of LocalBuilder)
	End Structure

End Class
End Namespace
