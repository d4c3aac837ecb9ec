Imports DrateVo.CommonData

Public Class ResizingTests

    ''' <summary>
    ''' Rounds to three decimals so fractional results can be compared exactly.
    ''' </summary>
    Private Shared Function Round(ParamArray Values As Double()) As Double()
        Return Values.Select(Function(v) Math.Round(v, 3)).ToArray
    End Function

    <Fact>
    Public Sub FitsOrFillsTheTargetKeepingTheShape()
        ' 400×300 goes into 800×400 at (10,20). Height limits the fit: the scale is 400/300, so
        ' the width is 533.33 and rounds to 533. X is 10 + (800-533.33)/2 = 143.33, which rounds
        ' to 143.
        Dim Fit As RectangleI = Resizing.Resize(400, 300, 10, 20, 800, 400)
        Assert.Equal({143, 20, 533, 400}, {Fit.X, Fit.Y, Fit.Width, Fit.Height})
        ' Fill uses the larger scale, 800/400 = 2, giving 800×600. Y is 20 + (400-600)/2 = -80, so
        ' the result overflows the target.
        Dim Fill As RectangleI = Resizing.Resize(400, 300, 10, 20, 800, 400, Resizing.ResizeMode.UniformToFill)
        Assert.Equal({10, -80, 800, 600}, {Fill.X, Fill.Y, Fill.Width, Fill.Height})

        Dim Tall As RectangleD = Resizing.Resize(400.0, 300.0, 0.0, 0.0, 200.0, 400.0)
        ' In a 200×400 target, width limits the fit: 200×150, centred at y = (400-150)/2 = 125.
        Assert.Equal({0, 125, 200, 150}, {Tall.X, Tall.Y, Tall.Width, Tall.Height})
        Dim TallFill As RectangleD = Resizing.Resize(400.0, 300.0, 0.0, 0.0, 200.0, 400.0, Resizing.ResizeMode.UniformToFill)
        ' Fill matches the height, 400, so the width is 533.333 and x = (200-533.333)/2 =
        ' -166.667.
        Assert.Equal({-166.667, 0, 533.333, 400}, Round(TallFill.X, TallFill.Y, TallFill.Width, TallFill.Height))
        Dim Flat As RectangleF = Resizing.Resize(400.0F, 300.0F, 0.0F, 0.0F, 800.0F, 400.0F)
        ' The Single overload follows the same arithmetic: x = (800-533.333)/2 = 133.333.
        Assert.Equal({133.333, 0, 533.333, 400}, Round(Flat.X, Flat.Y, Flat.Width, Flat.Height))
        Dim SingleFill As RectangleF = Resizing.Resize(400.0F, 300.0F, 0.0F, 0.0F, 200.0F, 400.0F, Resizing.ResizeMode.UniformToFill)
        Assert.Equal({-166.667, 0, 533.333, 400}, Round(SingleFill.X, SingleFill.Y, SingleFill.Width, SingleFill.Height))
    End Sub

    <Fact>
    Public Sub EqualShapesFillTheTargetAndUnknownModesAreRefused()
        ' A mode of 0 works only when the shapes already match, here 4:3 and 8:6, and the result
        ' is then the target itself. With differing shapes, every overload throws NopeException.
        Dim Same As RectangleI = Resizing.Resize(4, 3, 1, 2, 8, 6, 0)
        Assert.Equal({1, 2, 8, 6}, {Same.X, Same.Y, Same.Width, Same.Height})
        Assert.Throws(Of NopeException)(Function() Resizing.Resize(4, 3, 0, 0, 8, 4, 0))
        Assert.Throws(Of NopeException)(Function() Resizing.Resize(4.0, 3.0, 0.0, 0.0, 4.0, 8.0, 0))
        Assert.Throws(Of NopeException)(Function() Resizing.Resize(4.0F, 3.0F, 0.0F, 0.0F, 4.0F, 8.0F, 0))
    End Sub

End Class
