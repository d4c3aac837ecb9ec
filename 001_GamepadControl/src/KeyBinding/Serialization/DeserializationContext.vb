Imports GamepadControl.KeyBinding.Actions
Imports GamepadControl.KeyBinding.Configurations
Imports System.Reflection
Imports System.Xml.Linq

Namespace KeyBinding.Serialization
''' <summary>
''' Represents the environment of a deserialization. Stores custom deserialization info that is necessary for 
''' deserializing key binding actions.
''' </summary>
Public Class DeserializationContext
    Private _ReferencableConfigurations As New Dictionary(Of Guid, KeyBindingConfiguration)
    ''' <summary>
    ''' Gets referencable configurations identified by the deserialized ID
    ''' </summary>
    ''' <remarks>
    ''' The caller has to fill this dictionary with data before calling into the Deserialize methods
    ''' </remarks>
    Public ReadOnly Property ReferencableConfigurations As Dictionary(Of Guid, KeyBindingConfiguration)
        <DebuggerStepThrough()> _
        Get
            Return _ReferencableConfigurations
        End Get
    End Property

    ''' <summary>
    ''' Gets a configuration by the specified identifier
    ''' </summary>
    Public Function GetConfigurationByIdentifier(ByVal Identifier As Guid) As KeyBindingConfiguration
        ' Throws KeyNotFoundException for an ID that was not added beforehand.
        Return ReferencableConfigurations(Identifier)
    End Function

    Private Shared ThingClasses As New List(Of DeserializableThing)

    ''' <summary>
    ''' Runs once, before the class is first used, and scans only the assembly that defines
    ''' KeyBindingAction. A type needs the attribute declared on itself, because inherited ones are
    ''' ignored. It also needs a public constructor taking (DeserializationContext, XElement);
    ''' without one, Constructor stays Nothing.
    ''' </summary>
    Shared Sub New()
        For Each Type As Type In DrateVo.Extensions.AttributeExtensions.GetInspectableTypes(GetType(KeyBindingAction).Assembly)
            Dim Attributes = Type.GetCustomAttributes(GetType(SerializableThingAttribute), False)
            If Attributes.Length > 0 Then
                ThingClasses.Add(New DeserializableThing With {.Type = Type, .TagName = CType(Attributes(0), SerializableThingAttribute).TagName, .Constructor = Type.GetConstructor(New Type() {GetType(DeserializationContext), GetType(XElement)})})
            End If
        Next
    End Sub

    Private Class DeserializableThing
        Public Type As Type
        Public TagName As String
        Public Constructor As ConstructorInfo
    End Class

    ''' <summary>
    ''' Deserializes an action from XML
    ''' </summary>
    ''' <param name="Source">The source</param>
    ''' <returns>The resulting action</returns>
    Public Function DeserializeAction(ByVal Source As XElement) As KeyBindingAction
        For Each ThingClass In ThingClasses
            ' The tag is compared as an XName without a namespace, so an element in an XML
            ' namespace never matches. If two types share a tag, the first one in GetTypes order
            ' wins.
            If ThingClass.TagName = Source.Name Then
                Try
                    Return ThingClass.Constructor.Invoke(New Object() {Me, Source})
                Catch ex As TargetInvocationException
                    ' Invoke wraps constructor exceptions in TargetInvocationException. This one
                    ' is unwrapped so callers can catch it by type, while other exceptions
                    ' propagate still wrapped.
                    If TypeOf ex.InnerException Is ReferencedConfigurationNotFoundException Then
                        Throw ex.InnerException
                    End If
                    Throw
                End Try
            End If
        Next
        Throw New ArgumentException("Es wurde kein Typ mit einem passenden TagName gefunden.", "Source")
    End Function
End Class
End Namespace
