Option Strict On

''' <summary>
''' Represents a two-dimensional vector.
''' </summary>
Public Structure Vector2D
    Private _X As Double
    Private _Y As Double

    ''' <summary>
    ''' Gets the X component of the vector.
    ''' </summary>
    Public ReadOnly Property X As Double
        <DebuggerStepThrough()> _
        Get
            Return _X
        End Get
    End Property

    ''' <summary>
    ''' Gets the Y component of the vector.
    ''' </summary>
    Public ReadOnly Property Y As Double
        <DebuggerStepThrough()> _
        Get
            Return _Y
        End Get
    End Property

    ''' <summary>
    ''' Gets the length of the vector.
    ''' </summary>
    Public ReadOnly Property Length As Double
        Get
            ' Euclidean length; (3, 4) gives 5.
            Return Math.Sqrt(Math.Pow(X, 2) + Math.Pow(Y, 2))
        End Get
    End Property

    ''' <summary>
    ''' Gets the angle of the vector in radians.
    ''' </summary>
    Public ReadOnly Property Angle As Double
        Get
            Dim Result As Double = Math.Atan2(Y, X)
            ' Atan2 yields (-π, π]; adding 2π maps negatives into [0, 2π). For example, (0, -1)
            ' gives -π/2, returned as 3π/2. The zero vector yields 0.
            If Result < 0 Then Return Result + 2 * Math.PI Else Return Result
        End Get
    End Property

    ''' <summary>
    ''' Creates a new vector.
    ''' </summary>
    ''' <param name="NewX">The X component.</param>
    ''' <param name="NewY">The Y component.</param>
    Public Sub New(ByVal NewX As Double, ByVal NewY As Double)
        _X = NewX
        _Y = NewY
    End Sub

    ''' <summary>
    ''' Calculates the componentwise product of two vectors.
    ''' </summary>
    Public Shared Function ComponentwiseProduct(ByVal Left As Vector2D,
                                         ByVal Right As Vector2D) As Vector2D
        ' Scales each axis separately: (2, 3) and (4, 5) give (8, 15).
        Return New Vector2D(Left.X * Right.X, Left.Y * Right.Y)
    End Function

    ''' <summary>
    ''' Creates a vector from polar coordinates.
    ''' </summary>
    ''' <param name="Length">Polar length.</param>
    ''' <param name="Angle">Polar angle in radians.</param>
    Public Shared Function FromPolar(ByVal Length As Double, ByVal Angle As Double) As Vector2D
        ' Inverse of Length and Angle, and a negative length points the opposite way. FromPolar(2,
        ' π/2) gives about (0, 2), where X is a tiny rounding residue rather than exactly 0.
        Return New Vector2D(Math.Cos(Angle) * Length,
                            Math.Sin(Angle) * Length)
    End Function
End Structure
