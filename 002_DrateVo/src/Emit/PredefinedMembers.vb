' Caches reflection handles for the framework members that emitted IL calls. The nested classes
' mirror each member's namespace and type path, so a caller writes
' PredefinedMembers.System.Delegate.Combine_Delegate_Delegate. Every holder class has a private
' constructor and only Shared ReadOnly fields, which are resolved when the class is first used.
' Field names encode the parameter types of the overload chosen, and each method lookup passes an
' exact parameter type array instead of a name alone.
Namespace Emit
Public NotInheritable Class PredefinedMembers
	Private Sub New
	End Sub
	''' <summary>
	''' Inside this file the nested class System hides the System namespace, so framework types are
	''' written with Global.System.
	''' </summary>
	Public NotInheritable Class System
		Private Sub New
		End Sub
		Public NotInheritable Class Type
			Private Sub New
			End Sub
			''' <summary>
			''' Within each holder, the field Type hides the System.Type class, so the lookups that
			''' follow call GetMethod on this field's value.
			''' </summary>
			Public Shared ReadOnly Type As Global.System.Type = GetType(Global.System.Type)
			''' <summary>
			''' Resolves GetTypeFromHandle(RuntimeTypeHandle), which the GetType macro calls after
			''' Ldtoken.
			''' </summary>
			Public Shared ReadOnly GetTypeFromHandle_RuntimeTypeHandle As Reflection.MethodInfo _
			  = Type.GetMethod("GetTypeFromHandle", _
			                   Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, _
			  Nothing, _
			  {GetType(Global.System.RuntimeTypeHandle)}, Nothing)
		End Class
		Public NotInheritable Class [Delegate]
			Private Sub New
			End Sub
			Public Shared ReadOnly Type As Global.System.Type = GetType(Global.System.Delegate)
			''' <summary>
			''' Combine and Remove with two Delegate parameters back the accessors that EmitEvent
			''' builds; the {Type, Type} array selects these overloads over the params-array forms.
			''' </summary>
			Public Shared ReadOnly Combine_Delegate_Delegate As Reflection.MethodInfo _
			  = Type.GetMethod("Combine", _
			                   Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, _
			  Nothing, _
			  {Type, Type}, Nothing)
			Public Shared ReadOnly Remove_Delegate_Delegate As Reflection.MethodInfo _
			  = Type.GetMethod("Remove", _
			                   Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, _
			  Nothing, _
			  {Type, Type}, Nothing)
		End Class
		Public NotInheritable Class EventHandler
			Private Sub New
			End Sub
			Public Shared ReadOnly Type As Global.System.Type = GetType(Global.System.EventHandler)
			''' <summary>
			''' Delegate constructors take the target object and a native function pointer, which is
			''' the pair that Ldftn followed by Newobj supplies.
			''' </summary>
			Public Shared ReadOnly Constructor_Object_IntPtr As Reflection.ConstructorInfo _
			  = Type.GetConstructor({GetType(Object), GetType(IntPtr)})
			''' <summary>
			''' Invoke(Object, EventArgs) is the instance method that raises an EventHandler.
			''' </summary>
			Public Shared ReadOnly Invoke_Object_EventArgs As Reflection.MethodInfo _
			  = Type.GetMethod("Invoke", _
			                   Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public, _
			  Nothing, _
			  {GetType(Object), GetType(Global.System.EventArgs)}, Nothing)
		End Class
		Public NotInheritable Class [EventArgs]
			Private Sub New
			End Sub
			Public Shared ReadOnly Type As Global.System.Type = GetType(Global.System.EventArgs)
			''' <summary>
			''' Empty is a public static field, so it is found with GetField instead of GetMethod.
			''' </summary>
			Public Shared ReadOnly Empty As Reflection.FieldInfo = Type.GetField("Empty", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
		End Class
		Public NotInheritable Class [Object]
			Private Sub New
			End Sub
			Public Shared ReadOnly Type As Global.System.Type = GetType(Object)
			''' <summary>
			''' EmptyTypes selects the parameterless Object constructor.
			''' </summary>
			Public Shared ReadOnly Constructor As Reflection.ConstructorInfo = Type.GetConstructor(Global.System.Type.EmptyTypes)
			Public Shared ReadOnly [ToString] As Reflection.MethodInfo = Type.GetMethod("ToString", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance, Nothing, Global.System.Type.EmptyTypes, Nothing)
			''' <summary>
			''' The static Equals(Object, Object) is chosen instead of the instance overload; it
			''' returns True for the same reference, False when only one side is Nothing, and
			''' otherwise calls the virtual Equals.
			''' </summary>
			Public Shared ReadOnly Equals_Object_Object As Reflection.MethodInfo _
			  = Type.GetMethod("Equals", _
			                   Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, _
			  Nothing, _
			  {GetType(Object), GetType(Object)}, Nothing)
		End Class
		Public NotInheritable Class [String]
			Private Sub New
			End Sub
			Public Shared ReadOnly Type As Global.System.Type = GetType(String)
			''' <summary>
			''' Compare(String, String) returns a negative, zero or positive result, and
			''' CompareEquality tests that result against zero.
			''' </summary>
			Public Shared ReadOnly Compare_String_String As Reflection.MethodInfo _
			  = Type.GetMethod("Compare", _
			                   Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, _
			  Nothing, _
			  {Type, Type}, Nothing)
			Public Shared ReadOnly Concat_String_String As Reflection.MethodInfo _
			  = Type.GetMethod("Concat", _
			                   Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, _
			  Nothing, _
			  {Type, Type}, Nothing)
			''' <summary>
			''' The three-string Concat overload gets its own field, because a lookup by the name
			''' Concat alone would be ambiguous.
			''' </summary>
			Public Shared ReadOnly Concat_String_String_String As Reflection.MethodInfo _
			  = Type.GetMethod("Concat", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, _
			  Nothing, {Type, Type, Type}, Nothing)
		End Class
		Public NotInheritable Class Console
			Private Sub New
			End Sub
			Public Shared ReadOnly Type As Global.System.Type = GetType(Global.System.Console)
			Public Shared ReadOnly WriteLine_String As Reflection.MethodInfo = Type.GetMethod("WriteLine", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, Nothing, {GetType(String)}, Nothing)
			Public Shared ReadOnly ReadLine As Reflection.MethodInfo = Type.GetMethod("ReadLine", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, Nothing, Global.System.Type.EmptyTypes, Nothing)
			Public Shared ReadOnly Beep As Reflection.MethodInfo = Type.GetMethod("Beep", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, Nothing, Global.System.Type.EmptyTypes, Nothing)
			Public Shared ReadOnly Beep_Int32 As Reflection.MethodInfo = Type.GetMethod("Beep", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, Nothing, {GetType(Integer)}, Nothing)
		End Class
		Public NotInheritable Class Runtime
			Private Sub New
			End Sub
			Public NotInheritable Class CompilerServices
				Private Sub New
				End Sub
				Public NotInheritable Class RuntimeHelpers
					Private Sub New
					End Sub
					Public Shared ReadOnly Type As Global.System.Type = GetType(Global.System.Runtime.CompilerServices.RuntimeHelpers)
					''' <summary>
					''' DirectCast emits a call to GetObjectValue(Object) when the target type is
					''' Object.
					''' </summary>
					Public Shared ReadOnly GetObjectValue_Object As Reflection.MethodInfo = GetType(Global.System.Runtime.CompilerServices.RuntimeHelpers).GetMethod("GetObjectValue", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, Nothing, {GetType(Object)}, Nothing)
				End Class
			End Class
		End Class
		Public NotInheritable Class Windows
			Private Sub New
			End Sub
			Public NotInheritable Class Forms
				Private Sub New
				End Sub
				Public NotInheritable Class MessageBox
					Private Sub New
					End Sub
					Public Shared ReadOnly Type As Global.System.Type = GetType(Global.System.Windows.Forms.MessageBox)
					''' <summary>
					''' Referring to MessageBox here requires the Windows Forms assembly at compile
					''' time.
					''' </summary>
					Public Shared ReadOnly Show_String As Reflection.MethodInfo = Type.GetMethod("Show", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, Nothing, {GetType(String)}, Nothing)
				End Class
			End Class
		End Class
	End Class
End Class
End Namespace
