''' <summary>
''' Holds shared helpers only; the private constructor keeps it from being instantiated.
''' </summary>
Public NotInheritable Class Resizing
    Private Sub New()
    End Sub

    Public Enum ResizeMode
        ''' <summary>Fit the source completely into the target rectangle, keeping the source aspect ratio.</summary>
        Uniform = 1
        ''' <summary>Completely fill the target rectangle possibly cropping the source image.</summary>
        UniformToFill = 2
    End Enum

    ''' <summary>
    ''' Returns where a source of the given size lands inside the target rectangle. Ratios are
    ''' height over width, so a smaller target ratio means a flatter, wider target. Example: a
    ''' 400x300 source (0.75) in an 800x400 target (0.5). Uniform gives width 533, left 133 and
    ''' the full height. UniformToFill gives width 800, height 600 and top -100.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Shared Function Resize(ByVal SourceWidth As Integer, ByVal SourceHeight As Integer, ByVal TargetX As Integer, ByVal TargetY As Integer, ByVal TargetWidth As Integer, ByVal TargetHeight As Integer, Optional ByVal Mode As ResizeMode = ResizeMode.Uniform) As DrateVo.CommonData.RectangleI
        Dim AResultWidth, AResultHeight As Integer
        Dim AResultLeft, AResultTop As Integer
        ' This is floating division, so a zero width yields Infinity or NaN instead of an
        ' exception. If either ratio is NaN, both comparisons below fail and the whole target
        ' rectangle is returned.
        Dim NewFrameRatio = TargetHeight / TargetWidth
        Dim OldFrameRatio = SourceHeight / SourceWidth

        If NewFrameRatio < OldFrameRatio Then
            'Der Zielframe ist flacher.

            Select Case Mode
                ' Height decides: the source is scaled to the target height and centered
                ' horizontally in the free space. Multiplying before the integer division
                ' keeps precision. The product must fit in Integer, and the result is
                ' truncated, so 160000 \ 300 gives 533.
                Case ResizeMode.Uniform
                    'Das Maximum am definierenden Maß ist normal.
                    AResultWidth = (TargetHeight * SourceWidth) \ SourceHeight
                    AResultHeight = TargetHeight
                    'Die Left ist um die Hälfte des Freiraums nach rechts versetzt.
                    AResultLeft = (TargetWidth - AResultWidth) \ 2
                    AResultTop = 0
                ' Width decides, and the source overhangs vertically. The top becomes negative
                ' by half the overhang, so the result reaches outside the target.
                Case ResizeMode.UniformToFill
                    'Das Maximum am invertierten Maß ist normal.
                    AResultWidth = TargetWidth
                    AResultHeight = (TargetWidth * SourceHeight) \ SourceWidth
                    'Die Left ist Null.
                    AResultLeft = 0
                    'Die Top ist um die Hälfte des Überhangs nach oben versetzt.
                    AResultTop = (TargetHeight - AResultHeight) \ 2
                ' Any value outside the two defined modes, such as 0, is rejected.
                Case Else
                    Throw New NopeException
            End Select

        ElseIf NewFrameRatio > OldFrameRatio Then
            'Der Zielframe ist steiler.

            Select Case Mode
                ' The target is narrower than the source shape, so width decides and the free
                ' space is split above and below.
                Case ResizeMode.Uniform
                    'Das Maximum am invertierten Maß ist normal.
                    AResultWidth = TargetWidth
                    AResultHeight = (TargetWidth * SourceHeight) \ SourceWidth
                    'Die Left ist Null.
                    AResultLeft = 0
                    'Die Top ist um die Hälfte des Freiraums nach unten versetzt.
                    AResultTop = (TargetHeight - AResultHeight) \ 2
                ' Height decides, and the result overhangs left and right, which makes the
                ' left offset negative.
                Case ResizeMode.UniformToFill
                    'Das Maximum am definierenden Maß ist normal.
                    AResultWidth = (TargetHeight * SourceWidth) \ SourceHeight
                    AResultHeight = TargetHeight
                    'Die Left ist um die Hälfte des Überhanges nach links versetzt.
                    AResultLeft = (TargetWidth - AResultWidth) \ 2
                    'Die Top ist Null.
                    AResultTop = 0
                Case Else
                    Throw New NopeException
            End Select

        Else
            'Die Seitenverhältnisse sind identisch.

            AResultWidth = TargetWidth
            ' With equal ratios both modes cover the whole target, so Mode is not checked in
            ' this branch.
            AResultHeight = TargetHeight
            AResultLeft = 0
            AResultTop = 0
        End If
        ' The offsets are relative to the target, so the target position is added last.
        Return New DrateVo.CommonData.RectangleI(TargetX + AResultLeft, TargetY + AResultTop, AResultWidth, AResultHeight)
    End Function

    ''' <summary>
    ''' Same arithmetic as the Integer overload but without truncation, so centering can land on
    ''' fractional positions. The example above gives width 533.33 and left 133.33.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Shared Function Resize(ByVal SourceWidth As Single, ByVal SourceHeight As Single, ByVal TargetX As Single, ByVal TargetY As Single, ByVal TargetWidth As Single, ByVal TargetHeight As Single, Optional ByVal Mode As ResizeMode = ResizeMode.Uniform) As DrateVo.CommonData.RectangleF
        Dim AResultWidth, AResultHeight As Single
        Dim AResultLeft, AResultTop As Single
        ' Single division by zero also gives Infinity or NaN rather than throwing.
        Dim NewFrameRatio = TargetHeight / TargetWidth
        Dim OldFrameRatio = SourceHeight / SourceWidth

        If NewFrameRatio < OldFrameRatio Then
            'Der Zielframe ist flacher.

            Select Case Mode
                Case ResizeMode.Uniform
                    'Das Maximum am definierenden Maß ist normal.
                    AResultWidth = TargetHeight * SourceWidth / SourceHeight
                    AResultHeight = TargetHeight
                    'Die Left ist um die Hälfte des Freiraums nach rechts versetzt.
                    AResultLeft = (TargetWidth - AResultWidth) / 2
                    AResultTop = 0
                Case ResizeMode.UniformToFill
                    'Das Maximum am invertierten Maß ist normal.
                    AResultWidth = TargetWidth
                    AResultHeight = TargetWidth * SourceHeight / SourceWidth
                    'Die Left ist Null.
                    AResultLeft = 0
                    'Die Top ist um die Hälfte des Überhangs nach oben versetzt.
                    AResultTop = (TargetHeight - AResultHeight) / 2
                Case Else
                    Throw New NopeException
            End Select

        ElseIf NewFrameRatio > OldFrameRatio Then
            'Der Zielframe ist steiler.

            Select Case Mode
                Case ResizeMode.Uniform
                    'Das Maximum am invertierten Maß ist normal.
                    AResultWidth = TargetWidth
                    AResultHeight = TargetWidth * SourceHeight / SourceWidth
                    'Die Left ist Null.
                    AResultLeft = 0
                    'Die Top ist um die Hälfte des Freiraums nach unten versetzt.
                    AResultTop = (TargetHeight - AResultHeight) / 2
                Case ResizeMode.UniformToFill
                    'Das Maximum am definierenden Maß ist normal.
                    AResultWidth = TargetHeight * SourceWidth / SourceHeight
                    AResultHeight = TargetHeight
                    'Die Left ist um die Hälfte des Überhanges nach links versetzt.
                    AResultLeft = (TargetWidth - AResultWidth) / 2
                    'Die Top ist Null.
                    AResultTop = 0
                Case Else
                    Throw New NopeException
            End Select

        Else
            'Die Seitenverhältnisse sind identisch.

            AResultWidth = TargetWidth
            AResultHeight = TargetHeight
            AResultLeft = 0
            AResultTop = 0
        End If
        Return New DrateVo.CommonData.RectangleF(TargetX + AResultLeft, TargetY + AResultTop, AResultWidth, AResultHeight)
    End Function

    ''' <summary>
    ''' Same arithmetic in Double precision.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Shared Function Resize(ByVal SourceWidth As Double, ByVal SourceHeight As Double, ByVal TargetX As Double, ByVal TargetY As Double, ByVal TargetWidth As Double, ByVal TargetHeight As Double, Optional ByVal Mode As ResizeMode = ResizeMode.Uniform) As DrateVo.CommonData.RectangleD
        Dim AResultWidth, AResultHeight As Double
        Dim AResultLeft, AResultTop As Double
        Dim NewFrameRatio = TargetHeight / TargetWidth
        Dim OldFrameRatio = SourceHeight / SourceWidth

        If NewFrameRatio < OldFrameRatio Then
            'Der Zielframe ist flacher.

            Select Case Mode
                Case ResizeMode.Uniform
                    'Das Maximum am definierenden Maß ist normal.
                    AResultWidth = TargetHeight * SourceWidth / SourceHeight
                    AResultHeight = TargetHeight
                    'Die Left ist um die Hälfte des Freiraums nach rechts versetzt.
                    AResultLeft = (TargetWidth - AResultWidth) / 2
                    AResultTop = 0
                Case ResizeMode.UniformToFill
                    'Das Maximum am invertierten Maß ist normal.
                    AResultWidth = TargetWidth
                    AResultHeight = TargetWidth * SourceHeight / SourceWidth
                    'Die Left ist Null.
                    AResultLeft = 0
                    'Die Top ist um die Hälfte des Überhangs nach oben versetzt.
                    AResultTop = (TargetHeight - AResultHeight) / 2
                Case Else
                    Throw New NopeException
            End Select

        ElseIf NewFrameRatio > OldFrameRatio Then
            'Der Zielframe ist steiler.

            Select Case Mode
                Case ResizeMode.Uniform
                    'Das Maximum am invertierten Maß ist normal.
                    AResultWidth = TargetWidth
                    AResultHeight = TargetWidth * SourceHeight / SourceWidth
                    'Die Left ist Null.
                    AResultLeft = 0
                    'Die Top ist um die Hälfte des Freiraums nach unten versetzt.
                    AResultTop = (TargetHeight - AResultHeight) / 2
                Case ResizeMode.UniformToFill
                    'Das Maximum am definierenden Maß ist normal.
                    AResultWidth = TargetHeight * SourceWidth / SourceHeight
                    AResultHeight = TargetHeight
                    'Die Left ist um die Hälfte des Überhanges nach links versetzt.
                    AResultLeft = (TargetWidth - AResultWidth) / 2
                    'Die Top ist Null.
                    AResultTop = 0
                Case Else
                    Throw New NopeException
            End Select

        Else
            'Die Seitenverhältnisse sind identisch.

            AResultWidth = TargetWidth
            AResultHeight = TargetHeight
            AResultLeft = 0
            AResultTop = 0
        End If
        Return New DrateVo.CommonData.RectangleD(TargetX + AResultLeft, TargetY + AResultTop, AResultWidth, AResultHeight)
    End Function

End Class
