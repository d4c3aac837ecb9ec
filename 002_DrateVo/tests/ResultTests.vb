Imports DrateVo.Results

Public Class ResultTests

    ''' <summary>
    ''' Each result holds either the parsed number or a message naming the bad text.
    ''' </summary>
    Private Shared Function Parse(Text As String) As ValuedErroredResult(Of Integer, String)
        Dim Value As Integer
        If Integer.TryParse(Text, Value) Then Return New ValuedErroredResult(Of Integer, String)(Value)
        Return New ValuedErroredResult(Of Integer, String)("not a number: " & Text)
    End Function

    <Fact>
    Public Sub ResultsCarryEitherAValueOrAnError()
        ' The same result type is seen through its value-only and error-only interfaces.
        Dim Good As IValuedResult(Of Integer) = Parse("12")
        Dim Bad As IErroredResult(Of String) = Parse("x")
        Assert.True(Good.Success)
        Assert.Equal(12, Good.Value)
        Assert.False(Bad.Success)
        Assert.Equal("not a number: x", Bad.Error)

        ' When both types are String, the Boolean decides the role. False stores "oops" as the
        ' error and leaves Value as Nothing.
        Dim Same As New ValuedErroredResult(Of String, String)("oops", False)
        Assert.Equal({False, Nothing, "oops"}, {Same.Success, Same.Value, Same.Error})
        ' True asks for "x" to be taken as the Integer value, and that cast fails.
        Assert.Throws(Of InvalidCastException)(Function() New ValuedErroredResult(Of Integer, String)("x", True))

        Assert.False(ValuedResult(Of String).Fail.Success)
        Assert.True(New ValuedResult(Of String)("v").Success)
        ' An ErroredResult built without an error succeeds. Passing an error, even Nothing, makes
        ' it fail.
        Assert.True(New ErroredResult(Of Exception)().Success)
        Dim Failed As IResult = New ErroredResult(Of Exception)(Nothing)
        Assert.False(Failed.Success)
    End Sub

End Class
