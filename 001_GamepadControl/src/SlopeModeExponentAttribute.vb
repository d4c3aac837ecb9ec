''' <summary>
''' Marks a field with an exponent. StickKeyBindingActionBase reads it from the selected SlopeMode
''' member to curve the stick deflection, and ToString shows the exponent value.
''' </summary>
<AttributeUsage(AttributeTargets.Field)>
Public Class SlopeModeExponentAttribute : Inherits Attribute

    Public ReadOnly Property Exponent As Double
        <DebuggerStepThrough()>
        Get
            Return _Exponent
        End Get
    End Property
    Private ReadOnly _Exponent As Double
    Public Sub New(NewExponent As Double)
        _Exponent = NewExponent
    End Sub

    Public Overrides Function ToString() As String
        Return $"<SlopeModeExponent({Exponent})>"
    End Function

End Class
