Imports DrateVo.Extensions

Public Class AttributeTests

    <AttributeUsage(AttributeTargets.All, AllowMultiple:=True)>
    Public Class NoteAttribute
        Inherits Attribute

        Public ReadOnly Text As String

        Public Sub New(Text As String)
            Me.Text = Text
        End Sub
    End Class

    ''' <summary>
    ''' Flags makes Apple Or Plain a valid value with no field of its own, which is the case the
    ''' combined lookup must reject.
    ''' </summary>
    <Flags>
    Public Enum Fruit
        <Note("red")> Apple = 1
        ''' <summary>
        ''' Two notes on one constant, allowed by AllowMultiple, make the case where a single lookup
        ''' throws.
        ''' </summary>
        <Note("blue"), Note("dark")> Berry = 2
        Plain = 4
    End Enum

    <Note("any")> Public Class Shape
    End Class

    <Note("round")> Public Class Circle
        Inherits Shape
    End Class

    ''' <summary>
    ''' Square declares no Note, and the tests expect none for it even though Shape's is
    ''' inheritable, so the lookups read only what a type itself declares.
    ''' </summary>
    Public Class Square
        Inherits Shape
    End Class

    <Fact>
    Public Sub ReadsTheAttributesOfConstantsAndTypes()
        Assert.Equal("red", Fruit.Apple.GetFieldAttribute(Of NoteAttribute).Text)
        ' The texts are sorted because reflection gives no fixed order for several attributes on
        ' one member.
        Assert.Equal({"blue", "dark"}, Fruit.Berry.GetFieldAttributes(Of NoteAttribute).Select(Function(a) a.Text).OrderBy(Function(t) t))
        Assert.Equal("round", GetType(Circle).GetAttribute(Of NoteAttribute).Text)
        Assert.Equal("round", New Circle().GetTypeAttribute(Of NoteAttribute).Text)
        Dim Found = GetType(Shape).SubTypesWithAttribute(Of NoteAttribute)
        ' Shape carries a Note too but is not returned, because only subtypes count and Square
        ' lacks one.
        Assert.Equal({GetType(Circle)}, Found.Select(Function(f) f.Type))
        Assert.Equal("round", Found(0).Attributes.Single.Text)
    End Sub

    <Fact>
    Public Sub RefusesNoneOrSeveralWhereOneIsAsked()
        Assert.Empty(Fruit.Plain.GetFieldAttributes(Of NoteAttribute))
        Assert.Throws(Of ArgumentException)(Function() Fruit.Plain.GetFieldAttribute(Of NoteAttribute))
        Assert.Throws(Of ArgumentException)(Function() Fruit.Berry.GetFieldAttribute(Of NoteAttribute))
        Assert.Throws(Of NopeException)(Function() (Fruit.Apple Or Fruit.Plain).GetFieldAttributes(Of NoteAttribute))
        Assert.Empty(GetType(Square).GetAttributes(Of NoteAttribute))
        Assert.Throws(Of ArgumentException)(Function() GetType(Square).GetAttribute(Of NoteAttribute))
        ' A null Type gives ArgumentNullException rather than an empty result.
        Assert.Throws(Of ArgumentNullException)(Function() CType(Nothing, Type).GetAttributes(Of NoteAttribute))
    End Sub

End Class
