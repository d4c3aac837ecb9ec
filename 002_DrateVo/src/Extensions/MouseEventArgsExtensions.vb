' Extension methods that turn a WinForms mouse event's wheel Delta into a direction and a count of
' whole wheel notches.
Namespace Extensions

    <System.Diagnostics.DebuggerNonUserCode>
    Public Module MouseEventArgsExtensions
        Public Enum MouseWheelDirection
            None = 0
            Away = 1
            Towards = 2
        End Enum

        <System.Runtime.CompilerServices.Extension>
        Public Function WheelDirection(Target As System.Windows.Forms.MouseEventArgs) As MouseWheelDirection
            If Target.Delta > 0 Then Return MouseWheelDirection.Away
            If Target.Delta < 0 Then Return MouseWheelDirection.Towards
            Return MouseWheelDirection.None
        End Function

        <System.Runtime.CompilerServices.Extension>
        Public Function WheelSteps(Target As System.Windows.Forms.MouseEventArgs) As Integer
            ' Integer division by 120, one standard wheel notch, drops any remainder: a Delta of
            ' -250 gives 2 steps, while a fine-grained Delta of 60 gives 0.
            Return Math.Abs(Target.Delta) \ 120
        End Function
    End Module

End Namespace
