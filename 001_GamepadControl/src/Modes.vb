''' <summary>
''' How a stick's deflection becomes speed: its length is raised to the exponent of the member.
''' </summary>
Public Enum SlopeMode
    <SlopeModeExponent(1)> Linear
    <SlopeModeExponent(1.5)> OnePointFive
    <SlopeModeExponent(2)> Quadratic
End Enum

''' <summary>
''' Whether a keyboard action sends a virtual key or a Unicode character.
''' </summary>
Public Enum KeyboardMode
    VirtualKey
    Character
End Enum
