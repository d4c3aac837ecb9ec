' Emits common IL patterns onto an ILGenerator or TypeBuilder: loading a Type object, casting the
' top of the stack, comparing two stacked values for equality, and defining a complete
' field-backed event. The stack helpers expect their operands already pushed by the caller and
' leave one result in their place. Each routine takes the target first and gets the framework
' methods it calls from PredefinedMembers.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Reflection.Emit
Imports DrateVo.Emit.IL
Namespace Emit.Macros
<EditorBrowsable(EditorBrowsableState.Never)> _
Public Module Macros

#Region "Typeinfos"
	<DebuggerStepThrough()> _
	Public Sub [GetType]( _
	  ByVal Target As ILGenerator, _
	  ByVal T As Type)
		' Ldtoken pushes a RuntimeTypeHandle, and GetTypeFromHandle turns it into the Type object,
		' which is the same sequence a GetType(X) expression compiles to.
		If (T Is Nothing) Then Throw New ArgumentNullException("T")
		Target.Ldtoken(T)
		Target.Call(PredefinedMembers.System.Type.GetTypeFromHandle_RuntimeTypeHandle)
	End Sub

	<DebuggerStepThrough()> _
	Public Sub [DirectCast]( _
	  ByVal Target As ILGenerator, _
	  ByVal TargetType As Type)
		If (TargetType Is Nothing) Then Throw New ArgumentNullException("TargetType")
		' No cast is needed for Object; GetObjectValue returns a copy of a boxed value type so the
		' result does not share the original box, and passes other references through unchanged.
		If (TargetType Is GetType(Object)) Then
			Target.Call(PredefinedMembers.System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue_Object)
		ElseIf (TargetType.IsValueType) Then
			' Unbox_Any yields the value itself from a box of that type, while Castclass keeps the
			' reference and throws InvalidCastException at run time when the object does not
			' match.
			Target.Unbox_Any(TargetType)
		ElseIf (TargetType.IsInterface OrElse TargetType.IsClass) Then
			Target.Castclass(TargetType)
		Else
			Throw New NopeException
		End If
	End Sub
#End Region

#Region "IL Macros"
	<DebuggerStepThrough()> _
	Public Sub CompareEquality( _
	  ByVal Target As ILGenerator)
		' Without a type, the values go through the static Object.Equals, so both must already be
		' references, and value types must be boxed first.
		CompareEquality(Target, Nothing)
	End Sub

	<DebuggerStepThrough()> _
	Public Sub CompareEquality( _
	  ByVal Target As ILGenerator, _
	  ByVal TypeOfValues As Type)
		If (TypeOfValues Is Nothing) Then
			Target.Call(PredefinedMembers.System.[Object].Equals_Object_Object)
		ElseIf (TypeOfValues.IsValueType) Then
			' A value type's own op_Equality(T, T) is used when it exists, as it does on Decimal
			' or DateTime; primitive types such as Integer have none and take the fallback path.
			Dim Method As MethodInfo = _
			  TypeOfValues.GetMethod( _
				"op_Equality", _
				BindingFlags.Default Or BindingFlags.Public Or BindingFlags.Static, Nothing, _
				{TypeOfValues, TypeOfValues}, Nothing)
			If (Method Is Nothing) Then
				' Fallback: the top value b is stored in the local, a is boxed, then b is reloaded
				' and boxed, so the stack [a, b] becomes [box a, box b] and Object.Equals(a, b)
				' sees them in their original order.
				Dim Field = CompareEqualityMethodCollection.GetField(Target, TypeOfValues)
				Target.Stloc(Field.TargetLocal.Target)
				Target.Box(TypeOfValues)
				Target.Ldloc(Field.TargetLocal.Target)
				Target.Box(TypeOfValues)
				Target.Call(PredefinedMembers.System.[Object].Equals_Object_Object)
			Else
				Target.Call(Method)
			End If
		ElseIf (TypeOfValues.IsInterface OrElse (TypeOfValues Is GetType(Object))) Then
			' Interfaces and Object are compared by reference identity; Ceq pushes 1 only when
			' both are the same instance, or both are Nothing.
			Target.Ceq()
		ElseIf (TypeOfValues Is GetType(String)) Then
			' Strings are compared by content: String.Compare returns 0 when they are equal, and
			' Ceq against 0 turns that into 1 or 0, so Compare("a","a")=0 gives 1 and
			' Compare("a","b")=-1 gives 0.
			Target.Call(PredefinedMembers.System.[String].Compare_String_String)
			Target.Ldc_I4_0()
			Target.Ceq()
		ElseIf (TypeOfValues.IsClass) Then
			' Other classes are also compared by reference, and no Equals override is called.
			Target.Ceq()
		Else
			Throw New NopeException
		End If
	End Sub
#End Region

#Region "IL Macros (Events)"
	<DebuggerStepThrough()> _
	Public Function EmitEvent(ByVal Target As TypeBuilder, _
	                          ByVal AccessModifiers As AccessModifiers, _
	                          ByVal IsStatic As Boolean, _
	                          ByVal EventName As String, _
	                          ByVal DelegateType As Type) As EmitEvent
		' A DelegateType of Nothing also fails this check, so it throws ArgumentException rather
		' than failing later in DefineField.
		If (Not GetType(EventHandler).IsAssignableFrom(DelegateType)) Then _
		   Throw New ArgumentException( _
		    "Der in DelegateType angegebene Typ muss von System.EventHandler erben.", _
		    "DelegateType")

		' Only the accessors carry the requested visibility; the backing field stays private.
		Dim EventFieldAttributes As FieldAttributes = FieldAttributes.Private
		' VtableLayoutMask has the same value as NewSlot. Instance accessors are virtual, final and
		' new-slot, so they can implement an interface event but cannot be overridden.
		Dim EventMethodAttributes As MethodAttributes = MethodAttributes.SpecialName Or MethodAttributes.VtableLayoutMask Or _
		                                                MethodAttributes.Final Or MethodAttributes.HideBySig Or MethodAttributes.Virtual
		' Each AccessModifiers value maps to its MethodAttributes access flag, and any other value
		' throws.
		Select Case AccessModifiers
			Case DrateVo.Emit.AccessModifiers.Family
				EventMethodAttributes = EventMethodAttributes Or MethodAttributes.Family
			Case DrateVo.Emit.AccessModifiers.Assembly
				EventMethodAttributes = EventMethodAttributes Or MethodAttributes.Assembly
			Case DrateVo.Emit.AccessModifiers.Private
				EventMethodAttributes = EventMethodAttributes Or MethodAttributes.Private
			Case DrateVo.Emit.AccessModifiers.Public
				EventMethodAttributes = EventMethodAttributes Or MethodAttributes.Public
			Case DrateVo.Emit.AccessModifiers.FamilyAndAssembly
				EventMethodAttributes = EventMethodAttributes Or MethodAttributes.FamANDAssem
			Case DrateVo.Emit.AccessModifiers.FamilyOrAssembly
				EventMethodAttributes = EventMethodAttributes Or MethodAttributes.FamORAssem
			Case Else
				Throw New NopeException
		End Select
		' With HasThis, arg 0 is the instance and arg 1 the handler; static accessors receive the
		' handler in arg 0.
		Dim CallingConvention As CallingConventions
		If (IsStatic) Then
			EventFieldAttributes = EventFieldAttributes Or FieldAttributes.Static
			' A static method cannot be virtual, so the vtable flags are dropped for static accessors.
			EventMethodAttributes = (EventMethodAttributes Or MethodAttributes.Static) And Not (MethodAttributes.VtableLayoutMask Or MethodAttributes.Final Or MethodAttributes.Virtual)
			CallingConvention = CallingConventions.Standard
		Else
			CallingConvention = CallingConventions.HasThis
		End If

		' The backing field is named EventName plus "Event", so "Changed" gives "ChangedEvent".
		Dim EventField = Target.DefineField( _
		  String.Concat(EventName, "Event"), _
		  DelegateType, _
		  EventFieldAttributes)

		' The add_ and remove_ prefixes follow the naming that compilers expect for event
		' accessors.
		Dim AddHandlerMethod = Target.DefineMethod( _
		  String.Concat("add_", EventName), _
		  EventMethodAttributes, _
		  CallingConvention, _
		  GetType(Void), _
		  {DelegateType})
		Dim AddHandlerGenerator = AddHandlerMethod.GetILGenerator
		If (IsStatic) Then
			' Static add loads the current field, combines it with the handler, casts the Delegate
			' result back to DelegateType for the typed field, and stores it; combining with an
			' empty field returns the handler itself.
			AddHandlerGenerator.Ldsfld(EventField)
			AddHandlerGenerator.Ldarg_0()
			AddHandlerGenerator.Call(PredefinedMembers.System.[Delegate].Combine_Delegate_Delegate)
			AddHandlerGenerator.Castclass(DelegateType)
			AddHandlerGenerator.Stsfld(EventField)
			AddHandlerGenerator.Ret()
		Else
			' This is pushed twice: the first copy serves the final Stfld and the second serves
			' the Ldfld that reads the current value.
			AddHandlerGenerator.Ldarg_0()
			AddHandlerGenerator.Ldarg_0()
			AddHandlerGenerator.Ldfld(EventField)
			AddHandlerGenerator.Ldarg_1()
			AddHandlerGenerator.Call(PredefinedMembers.System.[Delegate].Combine_Delegate_Delegate)
			AddHandlerGenerator.Castclass(DelegateType)
			AddHandlerGenerator.Stfld(EventField)
			AddHandlerGenerator.Ret()
		End If

		Dim RemoveHandlerMethod = Target.DefineMethod( _
		  String.Concat("remove_", EventName), _
		  EventMethodAttributes, _
		  CallingConvention, _
		  GetType(Void), _
		  {DelegateType})
		Dim RemoveHandlerGenerator = RemoveHandlerMethod.GetILGenerator()
		If (IsStatic) Then
			RemoveHandlerGenerator.Ldsfld(EventField)
			RemoveHandlerGenerator.Ldarg_0()
			' Remove returns Nothing once the last handler is gone, Castclass lets Nothing
			' through, and so the field ends up empty.
			RemoveHandlerGenerator.Call(PredefinedMembers.System.[Delegate].Remove_Delegate_Delegate)
			RemoveHandlerGenerator.Castclass(DelegateType)
			RemoveHandlerGenerator.Stsfld(EventField)
			RemoveHandlerGenerator.Ret()
		Else
			RemoveHandlerGenerator.Ldarg_0()
			RemoveHandlerGenerator.Ldarg_0()
			RemoveHandlerGenerator.Ldfld(EventField)
			RemoveHandlerGenerator.Ldarg_1()
			RemoveHandlerGenerator.Call(PredefinedMembers.System.[Delegate].Remove_Delegate_Delegate)
			RemoveHandlerGenerator.Castclass(DelegateType)
			RemoveHandlerGenerator.Stfld(EventField)
			RemoveHandlerGenerator.Ret()
		End If


		' The event links only the add and remove accessors; no raise method is set on it.
		Dim EventMember = Target.DefineEvent(EventName, EventAttributes.None, DelegateType)
		EventMember.SetAddOnMethod(AddHandlerMethod)
		EventMember.SetRemoveOnMethod(RemoveHandlerMethod)

		Return New EmitEvent( _
		  EventMember, _
		  EventField, _
		  AddHandlerMethod, _
		  RemoveHandlerMethod)
	End Function
#End Region

End Module
End Namespace
