Imports System.Globalization
Imports System.Threading
Imports DrateVo.Extensions

Public Class XmlTests

    ''' <summary>
    ''' Shared fixture with one attribute per supported type, plus Bad, whose value none of the
    ''' typed readers accept; Count is negative so sign handling is covered.
    ''' </summary>
    Private ReadOnly Element As XElement =
        <Item Name="pad" Id="6f1c2d3e-0a1b-4c5d-8e9f-a0b1c2d3e4f5" Key="x" On="True" Count="-42" Scale="2.5" Day="Friday" Bad="?"/>

    <Fact>
    Public Sub ReadsEveryKindOfAttribute()
        Assert.Equal("pad", Element.GetAttributeString("Name"))
        Assert.Equal(New Guid("6f1c2d3e-0a1b-4c5d-8e9f-a0b1c2d3e4f5"), Element.GetAttributeGuid("Id"))
        Assert.Equal("x"c, Element.GetAttributeChar("Key"))
        Assert.True(Element.GetAttributeBoolean("On"))
        Assert.Equal(-42, Element.GetAttributeInteger("Count"))
        Assert.Equal(2.5, Element.GetAttributeDouble("Scale"))
        Assert.Equal(DayOfWeek.Friday, Element.GetAttributeEnum(Of DayOfWeek)("Day"))
        Assert.Equal("pad", Element.TryGetAttributeString("Name"))
        Assert.Equal(New Guid("6f1c2d3e-0a1b-4c5d-8e9f-a0b1c2d3e4f5"), Element.TryGetAttributeGuid("Id"))
        Assert.Equal("x"c, Element.TryGetAttributeChar("Key"))
        Assert.True(Element.TryGetAttributeBoolean("On"))
        Assert.Equal(-42, Element.TryGetAttributeInteger("Count"))
        Assert.Equal(2.5, Element.TryGetAttributeDouble("Scale"))
        Assert.Equal(DayOfWeek.Friday, Element.TryGetAttributeEnum(Of DayOfWeek)("Day"))
    End Sub

    <Fact>
    Public Sub DoublesAreReadInvariantWhateverTheCulture()
        ' The caller's culture is saved and restored in Finally, so a failed assert cannot leave
        ' other tests running under German settings.
        Dim Saved = Thread.CurrentThread.CurrentCulture
        Try
            ' de-DE uses a comma as the decimal separator, so a culture-sensitive parse of "2.5"
            ' would not yield 2.5.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            ' XAttribute formats the Double invariantly, so the stored text is "2.5" while the
            ' thread culture is German.
            Dim Saving As New XElement("Item", New XAttribute("Scale", 2.5))
            Assert.Equal(2.5, Saving.GetAttributeDouble("Scale"))
            Assert.Equal(2.5, Saving.TryGetAttributeDouble("Scale"))
        Finally
            Thread.CurrentThread.CurrentCulture = Saved
        End Try
    End Sub

    <Fact>
    Public Sub MissingAttributesThrowOrGiveNothing()
        ' On the Get path a missing attribute surfaces as NullReferenceException, not a dedicated
        ' exception type.
        Assert.Throws(Of NullReferenceException)(Function() Element.GetAttributeString("None"))
        Assert.Throws(Of NullReferenceException)(Function() Element.GetAttributeInteger("None"))
        Assert.Null(Element.TryGetAttributeString("None"))
        ' Passing True still returns Nothing for an absent attribute; the flag only affects values
        ' that exist but fail to parse, as the later tests show.
        Assert.Null(Element.TryGetAttributeGuid("None", True))
        Assert.Null(Element.TryGetAttributeChar("None", True))
        Assert.Null(Element.TryGetAttributeBoolean("None", True))
        Assert.Null(Element.TryGetAttributeInteger("None", True))
        Assert.Null(Element.TryGetAttributeDouble("None", True))
        Assert.Null(Element.TryGetAttributeEnum(Of DayOfWeek)("None", True))
    End Sub

    <Fact>
    Public Sub BadValuesThrowOrGiveNothingAsAsked()
        Assert.Throws(Of FormatException)(Function() Element.GetAttributeGuid("Bad"))
        ' "pad" has three characters, so it cannot be read as a single Char.
        Assert.Throws(Of InvalidOperationException)(Function() Element.GetAttributeChar("Name"))
        Assert.Throws(Of FormatException)(Function() Element.GetAttributeBoolean("Bad"))
        Assert.Throws(Of FormatException)(Function() Element.GetAttributeInteger("Bad"))
        Assert.Throws(Of FormatException)(Function() Element.GetAttributeDouble("Bad"))
        Assert.Throws(Of ArgumentException)(Function() Element.GetAttributeEnum(Of DayOfWeek)("Bad"))
        ' Without the flag, a value that fails to parse gives Nothing instead of an exception.
        Assert.Null(Element.TryGetAttributeGuid("Bad"))
        Assert.Null(Element.TryGetAttributeChar("Name"))
        Assert.Null(Element.TryGetAttributeBoolean("Bad"))
        Assert.Null(Element.TryGetAttributeInteger("Bad"))
        Assert.Null(Element.TryGetAttributeDouble("Bad"))
        Assert.Null(Element.TryGetAttributeEnum(Of DayOfWeek)("Bad"))
        ' With True, every TryGet reader raises FormatException, even for Enum, where the Get
        ' reader raises ArgumentException instead.
        Assert.Throws(Of FormatException)(Function() Element.TryGetAttributeGuid("Bad", True))
        Assert.Throws(Of FormatException)(Function() Element.TryGetAttributeChar("Name", True))
        Assert.Throws(Of FormatException)(Function() Element.TryGetAttributeBoolean("Bad", True))
        Assert.Throws(Of FormatException)(Function() Element.TryGetAttributeInteger("Bad", True))
        Assert.Throws(Of FormatException)(Function() Element.TryGetAttributeDouble("Bad", True))
        Assert.Throws(Of FormatException)(Function() Element.TryGetAttributeEnum(Of DayOfWeek)("Bad", True))
        ' Integer is not an enum type, so the call is rejected even though "-42" is a valid number
        ' and no flag is passed.
        Assert.Throws(Of ArgumentException)(Function() Element.TryGetAttributeEnum(Of Integer)("Count"))
    End Sub

End Class
