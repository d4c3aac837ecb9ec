' Shared machinery for actions driven by an analog stick. UpdateStickValue turns the latest stick
' position into a per-gamepad velocity, using the inversion flags, the SlopeMode exponent curve
' and Speed. ApplyAction is then called with the elapsed time; it integrates that velocity and
' passes only the whole-number part to ApplyActionCore, keeping the fraction for later calls.
' State lives in MovementValues, one entry per gamepad, so two controllers bound to the same
' action do not mix their movement. Subclasses supply the output step and a blank instance for
' Clone, and the settings serialize as attributes of a StickKeyBindingActionBase element.
Imports DrateVo
Imports DrateVo.Extensions

Namespace KeyBinding.Actions.Stick
Public MustInherit Class StickKeyBindingActionBase
    Inherits KeyBindingAction
    Implements IContinuousAction


    ''' <summary>
    ''' Scales the X and Y results of GetMovementValue after the curve is applied. At (1, 1) it
    ''' changes nothing, and Clone does not copy it.
    ''' </summary>
    Protected MovementFactor As New Vector2D(1, 1)

    Public Property SlopeMode As SlopeMode
        Get
            Return _SlopeMode
        End Get
        Set(value As SlopeMode)
            ExtendedChangeIfDifferent(_SlopeMode, value, "SlopeMode")
        End Set
    End Property
    Private _SlopeMode As SlopeMode
    Public Property Speed As Double
        Get
            Return _Speed
        End Get
        Set(value As Double)
            ExtendedChangeIfDifferent(_Speed, value, "Speed")
        End Set
    End Property
    ''' <summary>
    ''' Starts at zero, so a freshly constructed action produces no movement until Speed is set.
    ''' </summary>
    Private _Speed As Double
    Public Property InvertX As Boolean
        Get
            Return _InvertX
        End Get
        Set(value As Boolean)
            ExtendedChangeIfDifferent(_InvertX, value, "InvertX")
        End Set
    End Property
    Private _InvertX As Boolean
    Public Property InvertY As Boolean
        Get
            Return _InvertY
        End Get
        Set(value As Boolean)
            ExtendedChangeIfDifferent(_InvertY, value, "InvertY")
        End Set
    End Property
    Private _InvertY As Boolean


    Protected Sub New()

    End Sub
    ''' <summary>
    ''' Reads back the StickKeyBindingActionBase element that Serialize writes.
    ''' </summary>
    Protected Sub New(Context As Serialization.DeserializationContext, Source As XElement)
        SlopeMode = Source.GetAttributeEnum(Of SlopeMode)("SlopeMode")
        Speed = Source.GetAttributeDouble("Speed")
        InvertX = Source.GetAttributeBoolean("InvertX")
        InvertY = Source.GetAttributeBoolean("InvertY")
    End Sub


    <MultithreadingAwareness()>
    Protected MustOverride Sub ApplyActionCore(MovementX As Integer, MovementY As Integer)
    Protected MustOverride Function CloneStickKeyBindingActionBase() As StickKeyBindingActionBase


    Private Class MovementData
        Public VelocityX As Double
        Public VelocityY As Double
        ''' <summary>
        ''' Hold movement not yet sent: fractions below one step carry over between ApplyAction
        ''' calls instead of being dropped.
        ''' </summary>
        Public CumulativeMovementX As Double = 0D
        Public CumulativeMovementY As Double = 0D
    End Class

    <MultithreadingAwareness()>
    Private MovementValues As New Dictionary(Of GamepadData.Gamepad, MovementData)


    Public Sub UpdateStickValue(StickValue As Vector2D, SenderGamepad As GamepadData.Gamepad) Implements IContinuousAction.UpdateStickValue
        Dim Movement As Vector2D = GetMovementValue(StickValue)

        With MovementValues.GetOrNew(SenderGamepad)
            .VelocityX = Movement.X
            .VelocityY = Movement.Y
        End With
    End Sub
    <MultithreadingAwareness()>
    Public Sub ApplyAction(SenderGamepad As GamepadData.Gamepad, TimePassed As Double) Implements IContinuousAction.ApplyAction
        With MovementValues.GetOrNew(SenderGamepad)
            ' With zero velocity nothing is sent, and any leftover fraction stays stored until
            ' movement resumes.
            If .VelocityX = 0 AndAlso .VelocityY = 0 Then Exit Sub

            .CumulativeMovementX += .VelocityX * TimePassed
            .CumulativeMovementY += .VelocityY * TimePassed

            Dim IntegerMovementX As Integer = 0
            Dim IntegerMovementY As Integer = 0

            ' Example: velocity 250 and TimePassed 0.01 add 2.5, so 2 steps go out and 0.5 stays;
            ' the next call reaches 3.0 and sends 3. Negative values round toward zero, so -1.7
            ' sends -1 and keeps -0.7, and anything between -1 and 1 waits.
            If .CumulativeMovementX >= 1 Then
                Dim flooredX As Double = Math.Floor(.CumulativeMovementX)
                IntegerMovementX = CInt(flooredX)
                .CumulativeMovementX -= flooredX
            ElseIf .CumulativeMovementX <= -1 Then
                Dim ceiledX As Double = Math.Ceiling(.CumulativeMovementX)
                IntegerMovementX = CInt(ceiledX)
                .CumulativeMovementX -= ceiledX
            End If

            If .CumulativeMovementY >= 1 Then
                Dim flooredY As Double = Math.Floor(.CumulativeMovementY)
                IntegerMovementY = CInt(flooredY)
                .CumulativeMovementY -= flooredY
            ElseIf .CumulativeMovementY <= -1 Then
                Dim ceiledY As Double = Math.Ceiling(.CumulativeMovementY)
                IntegerMovementY = CInt(ceiledY)
                .CumulativeMovementY -= ceiledY
            End If

            Me.ApplyActionCore(IntegerMovementX, IntegerMovementY)
        End With
    End Sub

    Private Function GetMovementValue(StickValue As Vector2D) As Vector2D
        ' A centred stick returns zero early, which also makes ApplyAction skip the tick.
        If StickValue.X = 0 AndAlso StickValue.Y = 0 Then Return New Vector2D(0, 0)

        Dim Factor As New Vector2D(If(InvertX, -1, 1), If(InvertY, -1, 1))
        Dim CorrectStickValue As Vector2D = Vector2D.ComponentwiseProduct(StickValue, Factor)
        Dim Length As Double = CorrectStickValue.Length
        Dim Angle As Double = -CorrectStickValue.Angle

        ' The distance from centre is raised to the exponent attached to the chosen SlopeMode
        ' member, then scaled by Speed. For example, length 0.5 with exponent 2 and Speed 1000
        ' gives 0.25 × 1000 = 250 per unit of time.
        Dim MovementLength As Double = Math.Pow(Length, SlopeMode.GetFieldAttribute(Of SlopeModeExponentAttribute).Exponent) * Speed

        Return Vector2D.ComponentwiseProduct(Vector2D.FromPolar(MovementLength, Angle), MovementFactor)
    End Function


    ''' <summary>
    ''' The subclass creates the instance and the base copies the four settings; per-gamepad
    ''' movement state starts empty in the copy.
    ''' </summary>
    Public Overrides Function Clone() As KeyBindingAction
        Dim Result As StickKeyBindingActionBase = CloneStickKeyBindingActionBase()

        Result.SlopeMode = Me.SlopeMode
        Result.Speed = Me.Speed
        Result.InvertX = Me.InvertX
        Result.InvertY = Me.InvertY

        Return Result
    End Function

    Public Overrides Function Serialize(Context As Serialization.SerializationContext) As XElement
        Dim XmlNamespace As XNamespace = ""
        Dim XName_StickKeyBindingActionBase As XName = XmlNamespace.GetName("StickKeyBindingActionBase")
        Dim XName_SlopeMode As XName = XmlNamespace.GetName("SlopeMode")
        Dim XName_Speed As XName = XmlNamespace.GetName("Speed")
        Dim XName_InvertX As XName = XmlNamespace.GetName("InvertX")
        Dim XName_InvertY As XName = XmlNamespace.GetName("InvertY")

        Dim Result As New XElement(XName_StickKeyBindingActionBase)
        Result.Add(New XAttribute(XName_SlopeMode, Me.SlopeMode))
        Result.Add(New XAttribute(XName_Speed, Me.Speed))
        Result.Add(New XAttribute(XName_InvertX, Me.InvertX))
        Result.Add(New XAttribute(XName_InvertY, Me.InvertY))

        Return Result
    End Function

End Class
End Namespace
