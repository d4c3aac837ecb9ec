Namespace CommonData

    ''' <summary>
    ''' A rectangle of Integer coordinates.
    ''' </summary>
    Public Structure RectangleI
        ''' <summary>
        ''' These are public mutable fields, and as this is a Structure every assignment copies all
        ''' four, so changing a copy leaves the original as it was; a default instance has all four
        ''' at zero.
        ''' </summary>
        Public X, Y, Width, Height As Integer

        ''' <summary>
        ''' The values are stored as given with no check, so a negative Width or Height is kept.
        ''' </summary>
        Public Sub New(NewX As Integer, NewY As Integer, NewWidth As Integer, NewHeight As Integer)
            X = NewX
            Y = NewY
            Width = NewWidth
            Height = NewHeight
        End Sub
    End Structure

    ''' <summary>
    ''' A rectangle of Single coordinates.
    ''' </summary>
    Public Structure RectangleF
        Public X, Y, Width, Height As Single

        ''' <summary>
        ''' Single holds about seven significant digits, so large coordinates lose their fractional
        ''' part.
        ''' </summary>
        Public Sub New(NewX As Single, NewY As Single, NewWidth As Single, NewHeight As Single)
            X = NewX
            Y = NewY
            Width = NewWidth
            Height = NewHeight
        End Sub
    End Structure

    ''' <summary>
    ''' A rectangle of Double coordinates.
    ''' </summary>
    Public Structure RectangleD
        Public X, Y, Width, Height As Double

        Public Sub New(NewX As Double, NewY As Double, NewWidth As Double, NewHeight As Double)
            X = NewX
            Y = NewY
            Width = NewWidth
            Height = NewHeight
        End Sub
    End Structure

End Namespace
