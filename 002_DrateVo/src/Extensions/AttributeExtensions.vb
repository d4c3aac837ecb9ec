Namespace Extensions
<DebuggerNonUserCode()> _
Public Module AttributeExtensions

	''' <summary>
	''' A subtype paired with its attributes of type T.
	''' </summary>
	Public Structure TypeWithAttributes(Of T As Attribute)
		Public ReadOnly Type As Type
		Public ReadOnly Attributes As List(Of T)
		Public Sub New(ByVal NewType As Type, ByVal NewAttributes As List(Of T))
			Type = NewType
			Attributes = NewAttributes
		End Sub
		Public Overrides Function ToString() As String
			Return $"{{Type: {Type}, Attributes: {String.Join(", ", Attributes)}}}"
		End Function
	End Structure

	''' <summary>
	''' Sucht alle Typen, die in der gleichen Assembly wie <paramref name="Target"/> definiert sind, und (von <paramref name="Target"/>) abgeleitet sind, und retourniert jene, - die ein Attribut des abgefragten Typs <typeparamref name="T"/> tragen, - zusammen mit ebendiesem Attribut als Instanz von <typeparamref name="T"/>.
	''' </summary>
	<System.Runtime.CompilerServices.Extension()> _
	Public Function SubTypesWithAttribute(Of T As Attribute)(ByVal Target As Type) As List(Of TypeWithAttributes(Of T))
		' Only types in Target's own assembly are scanned, and Target itself is left out. Types
		' that cannot be loaded or inspected here are passed over.
		Return _
		 (From Type In Target.Assembly.GetInspectableTypes _
		  Where (Type <> Target) AndAlso Target.IsAssignableFrom(Type) _
		  Let Attributes = Type.GetCustomAttributes(GetType(T), False) _
		  Where Attributes.Length > 0 _
		  Select New TypeWithAttributes(Of T) _
		   (Type, Attributes.AsTypedEnumerable(Of T).ToList)).ToList
	End Function

	''' <summary>
	''' The types of <paramref name="Assembly"/> that load and whose layout and attributes can be read. A type
	''' that cannot, e.g. one built on an assembly this platform lacks, is passed over.
	''' </summary>
	<System.Runtime.CompilerServices.Extension()> _
	Public Function GetInspectableTypes(ByVal Assembly As System.Reflection.Assembly) As IEnumerable(Of Type)
		Dim Types As Type()
		Try
			Types = Assembly.GetTypes
		Catch ex As System.Reflection.ReflectionTypeLoadException
			Types = ex.Types
		End Try
		Return Types.Where(Function(Type)
			Try
				Return Type IsNot Nothing AndAlso GetType(Object).IsAssignableFrom(Type) AndAlso Type.GetCustomAttributes(False) IsNot Nothing
			Catch ex As TypeLoadException
				Return False
			End Try
		End Function)
	End Function

	''' <summary>
	''' Ruft die <typeparamref name="T"/> Attribute ab, mit denen <paramref name="Target"/> annotiert wurde.
	''' </summary>
	<System.Runtime.CompilerServices.Extension()> _
	Public Function GetFieldAttributes(Of T As Attribute)(ByVal Target As [Enum]) As T()
		' Constants are matched by value. For aliased constants, the first one GetFields returns
		' wins, and a flag combination that matches no single constant reaches the throw.
		For Each Field As System.Reflection.FieldInfo In Target.GetType.GetFields(Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public)
			Dim Value = Field.GetValue(Nothing)
			If (Target.CompareTo(Value) = 0) Then
				Dim Attributes = Field.GetCustomAttributes(GetType(T), False)
				If (Attributes.Length = 0) Then
					Return New T() {}
				Else
					' GetCustomAttributes(Type, Boolean) returns an array of the requested
					' attribute type, so this cast holds.
					Return DirectCast(Attributes, T())
				End If
			End If
		Next
		Throw New NopeException("In Target.GetType.GetFields(Public | Static) wurde kein Feld gefunden, dessen Wert Target entspricht. Das ist ein Bug.")
	End Function

	<System.Runtime.CompilerServices.Extension()> _
	Public Function GetFieldAttribute(Of T As Attribute)(ByVal Target As [Enum]) As T
		' Exactly one attribute is required. None and several both throw ArgumentException.
		Dim Attributes = Target.GetFieldAttributes(Of T)()

		If (Attributes.Length = 0) Then
			Throw New ArgumentException($"Die Enum-Konstante {Target} hat kein Attribut vom Typ {GetType(T).Name}")
		ElseIf (Attributes.Length > 1) Then
			Throw New ArgumentException($"Die Enum-Konstante {Target} hat mehrere Attribute vom Typ {GetType(T).Name}")
		Else
			Return Attributes(0)
		End If
	End Function

	<System.Runtime.CompilerServices.Extension()> _
	Public Function GetTypeAttributes(Of T As Attribute)(ByVal Target As Object) As T()
		' GetType is called first, so a Nothing Target throws NullReferenceException, not
		' ArgumentNullException.
		Return GetAttributes(Of T)(Target.GetType)
	End Function

	<System.Runtime.CompilerServices.Extension()> _
	Public Function GetTypeAttribute(Of T As Attribute)(ByVal Target As Object) As T
		Return GetAttribute(Of T)(Target.GetType)
	End Function

	<System.Runtime.CompilerServices.Extension()> _
	Public Function GetAttributes(Of T As Attribute)(ByVal Target As Type) As T()
		If (Target Is Nothing) Then
			Throw New ArgumentNullException("Target")
		Else
			Return DirectCast(Target.GetCustomAttributes(GetType(T), False), T())
		End If
	End Function

	<System.Runtime.CompilerServices.Extension()> _
	Public Function GetAttribute(Of T As Attribute)(ByVal Target As Type) As T
		Dim Attributes As T() = GetAttributes(Of T)(Target)

		If (Attributes.Length = 0) Then
			Throw New ArgumentException($"Der Typ {Target.Name} hat kein Attribut vom Typ {GetType(T).Name}")
		ElseIf (Attributes.Length > 1) Then
			Throw New ArgumentException($"Der Typ {Target.Name} hat mehrere Attribute vom Typ {GetType(T).Name}")
		Else
			Return Attributes(0)
		End If
	End Function

End Module
End Namespace
