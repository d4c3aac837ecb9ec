Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Runtime.CompilerServices

Namespace Emit

    ''' <summary>
    ''' Shorthands for <see cref="ILGenerator.Emit(OpCode)"/>: each emits the opcode of its name.
    ''' </summary>
    Public Module IL

        ''' <summary>
        ''' In an instance method argument 0 is the instance itself, while in a shared method it is
        ''' the first declared parameter.
        ''' </summary>
        <Extension> Public Sub Ldarg_0(Target As ILGenerator)
            Target.Emit(OpCodes.Ldarg_0)
        End Sub

        <Extension> Public Sub Ldarg_1(Target As ILGenerator)
            Target.Emit(OpCodes.Ldarg_1)
        End Sub

        <Extension> Public Sub Ret(Target As ILGenerator)
            Target.Emit(OpCodes.Ret)
        End Sub

        ''' <summary>
        ''' This pops two values and pushes the Int32 1 when they are equal, otherwise 0.
        ''' </summary>
        <Extension> Public Sub Ceq(Target As ILGenerator)
            Target.Emit(OpCodes.Ceq)
        End Sub

        <Extension> Public Sub Ldc_I4_0(Target As ILGenerator)
            Target.Emit(OpCodes.Ldc_I4_0)
        End Sub

        <Extension> Public Sub Conv_I(Target As ILGenerator)
            Target.Emit(OpCodes.Conv_I)
        End Sub

        ''' <summary>
        ''' This pushes a RuntimeTypeHandle, not a Type, and Type.GetTypeFromHandle turns it into
        ''' one.
        ''' </summary>
        <Extension> Public Sub Ldtoken(Target As ILGenerator, T As Type)
            Target.Emit(OpCodes.Ldtoken, T)
        End Sub

        ''' <summary>
        ''' This throws InvalidCastException when the object isn't of type T, and a null reference
        ''' passes through unchanged.
        ''' </summary>
        <Extension> Public Sub Castclass(Target As ILGenerator, T As Type)
            Target.Emit(OpCodes.Castclass, T)
        End Sub

        ''' <summary>
        ''' For a value type this unboxes, and for a reference type it acts like castclass.
        ''' </summary>
        <Extension> Public Sub Unbox_Any(Target As ILGenerator, T As Type)
            Target.Emit(OpCodes.Unbox_Any, T)
        End Sub

        ''' <summary>
        ''' This boxes a value type and leaves a reference type's reference as it is.
        ''' </summary>
        <Extension> Public Sub Box(Target As ILGenerator, T As Type)
            Target.Emit(OpCodes.Box, T)
        End Sub

        ''' <summary>
        ''' This emits a plain call, which runs exactly Method with no virtual dispatch.
        ''' </summary>
        <Extension> Public Sub [Call](Target As ILGenerator, Method As MethodInfo)
            Target.Emit(OpCodes.Call, Method)
        End Sub

        <Extension> Public Sub Stloc(Target As ILGenerator, Local As LocalBuilder)
            Target.Emit(OpCodes.Stloc, Local)
        End Sub

        <Extension> Public Sub Ldloc(Target As ILGenerator, Local As LocalBuilder)
            Target.Emit(OpCodes.Ldloc, Local)
        End Sub

        <Extension> Public Sub Ldsfld(Target As ILGenerator, Field As FieldInfo)
            Target.Emit(OpCodes.Ldsfld, Field)
        End Sub

        <Extension> Public Sub Stsfld(Target As ILGenerator, Field As FieldInfo)
            Target.Emit(OpCodes.Stsfld, Field)
        End Sub

        ''' <summary>
        ''' This expects the object, or a pointer to the value, on the stack, and Stfld also expects
        ''' the new value above it.
        ''' </summary>
        <Extension> Public Sub Ldfld(Target As ILGenerator, Field As FieldInfo)
            Target.Emit(OpCodes.Ldfld, Field)
        End Sub

        <Extension> Public Sub Stfld(Target As ILGenerator, Field As FieldInfo)
            Target.Emit(OpCodes.Stfld, Field)
        End Sub

    End Module

End Namespace
