Namespace KeyBinding.Serialization
''' <summary>
''' Marks a type that can be deserialized from an XML element with the given tag name.
''' </summary>
<AttributeUsage(AttributeTargets.All)> _
Public Class SerializableThingAttribute
    Inherits Attribute

    Private _TagName As String
    ''' <summary>
    ''' Gets the tag name of the XML element
    ''' </summary>
    Public ReadOnly Property TagName As String
        <DebuggerStepThrough()> _
        Get
            Return _TagName
        End Get
    End Property

    ''' <summary>
    ''' Creates a new attribute with the specified tag name
    ''' </summary>
    ''' <param name="NewTagName">The tag name</param>
    Public Sub New(ByVal NewTagName As String)
        ' Must equal the element's local name exactly and differ from every other marked type's
        ' tag, since deserialization picks the first type whose tag matches.
        _TagName = NewTagName
    End Sub
End Class
End Namespace
