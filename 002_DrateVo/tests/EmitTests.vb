Imports System.Reflection
Imports System.Reflection.Emit
Imports DrateVo.Emit
Imports DrateVo.Emit.IL
Imports M = DrateVo.Emit.Macros.Macros

Public Class EmitTests

    ''' <summary>
    ''' Both cases share one run-only dynamic module, so each defines its type under a different
    ''' name.
    ''' </summary>
    Private Shared ReadOnly Mod_ As ModuleBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("EmitTests"), AssemblyBuilderAccess.Run).DefineDynamicModule("EmitTests")

    ''' <summary>
    ''' Defines a public static method on Builder whose body is Ldarg_0, Ldarg_1 (for two
    ''' parameters), then Body, then Ret.
    ''' </summary>
    Private Shared Sub DefineMethod(Builder As TypeBuilder, Name As String, Result As Type, Parameters As Type(), Body As Action(Of ILGenerator))
        Dim IL = Builder.DefineMethod(Name, MethodAttributes.Public Or MethodAttributes.Static, Result, Parameters).GetILGenerator
        ' The arguments are pushed before Body runs, so each macro finds its operands already on
        ' the evaluation stack. A method with no parameters pushes nothing.
        If Parameters.Length > 0 Then IL.Ldarg_0()
        If Parameters.Length > 1 Then IL.Ldarg_1()
        Body(IL)
        IL.Ret()
    End Sub

    <Fact>
    Public Sub EmittedTypesRaiseEventsCompareAndCast()
        Dim Builder = Mod_.DefineType("Built", TypeAttributes.Public)
        ' EmitEvent returns a description of the event, including its backing delegate field.
        ' False here makes it an instance event.
        Dim Changed = M.EmitEvent(Builder, AccessModifiers.Public, False, "Changed", GetType(EventHandler))
        DefineMethod(Builder, "SameNumber", GetType(Boolean), {GetType(Integer), GetType(Integer)}, Sub(IL) M.CompareEquality(IL, GetType(Integer)))
        DefineMethod(Builder, "SameMoney", GetType(Boolean), {GetType(Decimal), GetType(Decimal)}, Sub(IL) M.CompareEquality(IL, GetType(Decimal)))
        DefineMethod(Builder, "SameText", GetType(Boolean), {GetType(String), GetType(String)}, Sub(IL) M.CompareEquality(IL, GetType(String)))
        ' With no type given, the boxed 5 and 5 still compare equal, so this is not a reference
        ' comparison. 5 against "5" is unequal.
        DefineMethod(Builder, "SameThing", GetType(Boolean), {GetType(Object), GetType(Object)}, Sub(IL) M.CompareEquality(IL))
        DefineMethod(Builder, "TypeOfDate", GetType(Type), {}, Sub(IL) M.GetType(IL, GetType(Date)))
        ' Converting to Integer works on a boxed 7. Converting a boxed 7 to String fails with
        ' InvalidCastException.
        DefineMethod(Builder, "ToNumber", GetType(Integer), {GetType(Object)}, Sub(IL) M.DirectCast(IL, GetType(Integer)))
        DefineMethod(Builder, "ToText", GetType(String), {GetType(Object)}, Sub(IL) M.DirectCast(IL, GetType(String)))
        ' CreateType completes the type, so every member must be defined before this call.
        Dim Built = Builder.CreateType

        Dim Instance = Activator.CreateInstance(Built)
        Dim Handler As EventHandler = Sub(s, e) Return
        ' The backing field is private to the instance, so it is looked up by the name EmitEvent
        ' reports.
        Dim Field = Built.GetField(Changed.EventField.Name, BindingFlags.NonPublic Or BindingFlags.Instance)
        Built.GetEvent("Changed").AddEventHandler(Instance, Handler)
        ' After one add, the field holds that very delegate. After the matching remove, it is
        ' Nothing again.
        Assert.Same(Handler, Field.GetValue(Instance))
        Built.GetEvent("Changed").RemoveEventHandler(Instance, Handler)
        Assert.Null(Field.GetValue(Instance))

        Dim Run = Function(Name As String, Args As Object()) Built.GetMethod(Name).Invoke(Nothing, Args)
        Assert.Equal({True, False}, {Run("SameNumber", {3, 3}), Run("SameNumber", {3, 4})})
        Assert.Equal({True, False}, {Run("SameMoney", {1.5D, 1.5D}), Run("SameMoney", {1.5D, 2D})})
        ' New String builds a separate "a" instance, so True here shows that strings are compared
        ' by value.
        Assert.Equal({True, False}, {Run("SameText", {"a", New String("a"c, 1)}), Run("SameText", {"a", "b"})})
        Assert.Equal({True, False}, {Run("SameThing", {5, 5}), Run("SameThing", {5, "5"})})
        Assert.Equal(GetType(Date), Run("TypeOfDate", {}))
        Assert.Equal(7, Run("ToNumber", {7}))
        Assert.Equal("t", Run("ToText", {"t"}))
        ' Reflection's Invoke wraps the cast failure, so the InvalidCastException is found as the
        ' inner exception.
        Dim Thrown = Assert.Throws(Of TargetInvocationException)(Function() Run("ToText", {7}))
        Assert.IsType(Of InvalidCastException)(Thrown.InnerException)
    End Sub

    <Fact>
    Public Sub StaticEventsUseAStaticFieldAndBadArgumentsAreRefused()
        Dim Builder = Mod_.DefineType("BuiltStatic", TypeAttributes.Public)
        ' True makes the event static, and Private makes its accessors non-public.
        Dim Changed = M.EmitEvent(Builder, AccessModifiers.Private, True, "Changed", GetType(EventHandler))
        ' Action is refused with ArgumentException, while EventHandler is accepted.
        Assert.Throws(Of ArgumentException)(Function() M.EmitEvent(Builder, AccessModifiers.Public, False, "Bad", GetType(Action)))
        ' An access modifier value of 0 is refused with NopeException. The refused calls leave the
        ' builder usable for CreateType.
        Assert.Throws(Of NopeException)(Function() M.EmitEvent(Builder, 0, False, "Bad", GetType(EventHandler)))
        Dim Built = Builder.CreateType

        Dim Handler As EventHandler = Sub(s, e) Return
        Dim Field = Built.GetField(Changed.EventField.Name, BindingFlags.NonPublic Or BindingFlags.Static)
        ' The private static add accessor named add_Changed is invoked directly, because the event
        ' itself is not public.
        Dim Add = Built.GetMethod("add_Changed", BindingFlags.NonPublic Or BindingFlags.Static)
        Add.Invoke(Nothing, {Handler})
        Add.Invoke(Nothing, {Handler})
        ' Adding the same handler twice combines it twice rather than ignoring the duplicate, so
        ' the invocation list has 2 entries.
        Assert.Equal(2, DirectCast(Field.GetValue(Nothing), EventHandler).GetInvocationList.Length)
        Built.GetMethod("remove_Changed", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {Handler})
        ' One remove takes off a single copy and leaves the lone delegate.
        Assert.Same(Handler, Field.GetValue(Nothing))
    End Sub

End Class
