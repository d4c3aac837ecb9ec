Imports System.Reflection.Emit
Namespace Emit.Macros
''' <summary>
''' Result of Macros.EmitEvent: the event, its private backing delegate field, and the add_ and
''' remove_ accessors that combine into that field.
''' </summary>
Public Class EmitEvent

	''' <summary>
	''' Stores the four builders exactly as passed, with no check for Nothing; the fields are
	''' assigned only here, so a result's members never change after construction.
	''' </summary>
	<DebuggerStepThrough()> _
	Public Sub New(ByVal NewEventMember As EventBuilder, ByVal NewEventField As FieldBuilder, ByVal NewAddHandlerMethod As MethodBuilder, ByVal NewRemoveHandlerMethod As MethodBuilder)
		_EventMember = NewEventMember
		_EventField = NewEventField
		_AddHandlerMethod = NewAddHandlerMethod
		_RemoveHandlerMethod = NewRemoveHandlerMethod
	End Sub

	''' <summary>
	''' The backing fields are private and assigned only in the constructor, and the properties have
	''' no setters, so callers can read the builders but never swap them.
	''' </summary>
	Private _EventMember As EventBuilder
	''' <summary>
	''' DebuggerStepThrough on each getter makes the debugger step over these one-line reads.
	''' </summary>
	Public ReadOnly Property EventMember() As EventBuilder
		<DebuggerStepThrough()> _
		Get
			Return _EventMember
		End Get
	End Property

	Private _EventField As FieldBuilder
	Public ReadOnly Property EventField() As FieldBuilder
		<DebuggerStepThrough()> _
		Get
			Return _EventField
		End Get
	End Property

	Private _AddHandlerMethod As MethodBuilder
	Public ReadOnly Property AddHandlerMethod() As MethodBuilder
		<DebuggerStepThrough()> _
		Get
			Return _AddHandlerMethod
		End Get
	End Property

	Private _RemoveHandlerMethod As MethodBuilder
	Public ReadOnly Property RemoveHandlerMethod() As MethodBuilder
		<DebuggerStepThrough()> _
		Get
			Return _RemoveHandlerMethod
		End Get
	End Property

End Class
End Namespace
