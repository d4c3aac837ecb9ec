' Holds seven unsigned 32-bit colorization settings in declared order. Visual Basic structures
' default to sequential layout, so the fields marshal as one contiguous block.
Namespace WinApi.Native

    Friend Structure DwmColorizationParams
        Public ColorizationColor As UInteger
        Public ColorizationAfterglow As UInteger
        Public ColorizationColorBalance As UInteger
        Public ColorizationAfterglowBalance As UInteger
        Public ColorizationBlurBalance As UInteger
        Public ColorizationGlassReflectionIntensity As UInteger
        Public ColorizationOpaqueBlend As UInteger
    End Structure

End Namespace
