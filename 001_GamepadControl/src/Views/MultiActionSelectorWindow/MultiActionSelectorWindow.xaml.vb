' Shows a window for picking one action of a multi-action. It positions itself so a center control
' sits on a given screen point, and it reads controller input through the intercept interface.
' Each call to Intercept first handles A (confirm) and B (cancel) as press-then-release. It then
' turns the left stick, the right stick and the D-pad into directions, and any new direction moves
' the selection. The selection is a direction plus an index into that direction's actions in the
' view model, where index -1 means nothing is selected. Confirming fires the selected action once
' with a press and a release, then closes.
Imports System.Windows
Imports GamepadControl.GamepadData
Imports GamepadControl.KeyBinding.Actions
Imports DrateVo
Imports DrateVo.Extensions

Namespace Views.MultiActionSelectorWindow
''' <summary>
''' Interaktionslogik für MultiActionSelectorWindow.xaml
''' </summary>
Public Class MultiActionSelectorWindow
    Implements GamepadControl.GamepadData.ITemporaryGamepadStateInterceptor

    Private ViewModel As MultiActionSelectorWindowViewModel
    Private CenterOnScreen As Point


    Private LeftStickDirection As Direction? = Nothing
    Private RightStickDirection As Direction? = Nothing
    Private DPadStickDirection As Direction? = Nothing
    ''' <summary>
    ''' Confirm and cancel act on release. A press counts only while something is selected, and
    ''' its release closes the window even when the selection has since gone.
    ''' </summary>
    Private AButtonIsDown As Boolean = False
    Private BButtonIsDown As Boolean = False

    Public Sub New(ByVal NewAction As KeyBinding.Actions.Button.MultiAction, ByVal NewCenterOnScreen As Point)
        ' The screen point is stored before layout because it is used only in the Loaded handler.
        CenterOnScreen = NewCenterOnScreen
        Me.InitializeComponent()
        ' The view model comes from the DataContext created by InitializeComponent, so SetData
        ' must follow it.
        ViewModel = Me.DataContext
        ViewModel.SetData(NewAction)
    End Sub
    Private Sub MultiActionSelectorWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Places the window so the top-left corner of CenterControl lands on the given point. For
        ' example, point (800,450) with the control at (150,100) inside the window gives Left 650
        ' and Top 350.
        Dim CenterControlPosOnMainWindow = CenterControl.TranslatePoint(New Point(0, 0), Me)
        Dim OffsetToCenterOfWindow = CenterOnScreen - CenterControlPosOnMainWindow
        Me.Left = OffsetToCenterOfWindow.X
        Me.Top = OffsetToCenterOfWindow.Y
    End Sub


#Region "ITemporaryGamepadStateInterceptor"
    Public Sub Intercept(SenderGamepad As GamepadControl.GamepadData.Gamepad, State As GamepadControl.XInput.IGamepadState) Implements GamepadControl.GamepadData.ITemporaryGamepadStateInterceptor.Intercept
        If ViewModel.CurrentSelectionIndex <> -1 AndAlso State.GetButtonIsDown(XInput.Button.A) Then
            AButtonIsDown = True
        ElseIf AButtonIsDown = True AndAlso Not State.GetButtonIsDown(XInput.Button.A) Then
            InvokeSelectedAction(SenderGamepad)
            Close()
            Return
        End If

        If State.GetButtonIsDown(XInput.Button.B) Then
            BButtonIsDown = True
        ElseIf BButtonIsDown = True Then
            Close()
        End If

        ' Each input source keeps its own last direction, so a stick held in one direction steps
        ' the selection only once. It must pass back through neutral (Nothing) before it steps
        ' again.
        CompareSetAndSelect(LeftStickDirection, DirectionFromStick(State.GetStickValue(XInput.Stick.Left)))
        CompareSetAndSelect(RightStickDirection, DirectionFromStick(State.GetStickValue(XInput.Stick.Right)))
        CompareSetAndSelect(DPadStickDirection, DirectionFromDPad(State))
    End Sub
    Private Sub CompareSetAndSelect(ByRef CurrentDirection As Direction?, NewDirection As Direction?)
        If CurrentDirection.NullableEquals(NewDirection) Then Return
        CurrentDirection = NewDirection
        If NewDirection.HasValue Then SelectInDirection(NewDirection.Value)
    End Sub
    Private Sub SelectInDirection(ByVal Direction As Direction)
        ' From no selection, the first push selects index 0 of that direction, but only if the
        ' direction has any actions.
        If ViewModel.CurrentSelectionIndex = -1 Then
            If IsValidIndexForThisDirection(Direction, 0) Then
                ViewModel.CurrentSelectionDirection = Direction
                ViewModel.CurrentSelectionIndex = 0
            End If
        Else
            If ViewModel.CurrentSelectionDirection = Direction Then
                ' Pushing the current direction again advances and stops at the last action.
                ' Pushing the opposite direction steps back, and stepping back from index 0 gives
                ' -1, which clears the selection. For example, with three Up actions, Up, Up gives
                ' index 1, and Down, Down then gives -1. A perpendicular direction jumps to its
                ' index 0 if it has actions and otherwise changes nothing.
                If IsValidIndexForThisDirection(Direction, ViewModel.CurrentSelectionIndex + 1) Then ViewModel.CurrentSelectionIndex += 1
            ElseIf (ViewModel.CurrentSelectionDirection = Direction.GetFieldAttribute(Of KeyBinding.Actions.OppositeDirectionAttribute)().OppositeDirection) Then
                ViewModel.CurrentSelectionIndex -= 1
            ElseIf (IsValidIndexForThisDirection(Direction, 0)) Then
                ViewModel.CurrentSelectionIndex = 0
                ViewModel.CurrentSelectionDirection = Direction
            End If
        End If
    End Sub
    Private Function IsValidIndexForThisDirection(ByVal ThisDirection As Direction, ByVal Index As Integer) As Boolean
        Return (Index < ViewModel.ActionsByDirection(ThisDirection).Count)
    End Function

    Private Sub InvokeSelectedAction(SenderGamepad As Gamepad)
        If ViewModel.CurrentSelectionIndex = -1 Then Return
        Dim Action = ViewModel.ActionsByDirection(ViewModel.CurrentSelectionDirection)(ViewModel.CurrentSelectionIndex).Target.Action
        ' Feeds a down and then an up to the action with the sending gamepad, acting as one full
        ' button press.
        Action.UpdateIsButtonDown(True, SenderGamepad)
        Action.UpdateIsButtonDown(False, SenderGamepad)
    End Sub



    Private Function DirectionFromDPad(State As GamepadControl.XInput.IGamepadState) As Direction?
        ' When several D-pad buttons are held, Up wins over Down, Down over Left, and Left over
        ' Right.
        If State.GetButtonIsDown(XInput.Button.DPadUp) Then Return Direction.Up
        If State.GetButtonIsDown(XInput.Button.DPadDown) Then Return Direction.Down
        If State.GetButtonIsDown(XInput.Button.DPadLeft) Then Return Direction.Left
        If State.GetButtonIsDown(XInput.Button.DPadRight) Then Return Direction.Right
        Return Nothing
    End Function

    Private Function DirectionFromStick(StickValue As Vector2D) As Direction?
        ' Sticks shorter than 0.5 count as neutral.
        If StickValue.Length < 0.5 Then Return Nothing
        ' Negating both arguments and adding pi maps the stick angle into 0 to 2pi. For example,
        ' (0,1) gives -pi/2 + pi = pi/2, which is Up. The four quarter-pi-wide sectors centred on
        ' 0, pi/2, pi and 3pi/2 become Right, Up, Left and Down.
        Dim Angle As Double = Math.Atan2(-StickValue.Y, -StickValue.X) + Math.PI
        If Angle < ((1.0 / 4.0) * Math.PI) Then
            Return Direction.Right
        ElseIf Angle >= ((1.0 / 4.0) * Math.PI) AndAlso Angle < ((3.0 / 4.0) * Math.PI) Then
            Return Direction.Up
        ElseIf Angle >= ((3.0 / 4.0) * Math.PI) AndAlso Angle < ((5.0 / 4.0) * Math.PI) Then
            Return Direction.Left
        ElseIf Angle >= ((5.0 / 4.0) * Math.PI) AndAlso Angle < ((7.0 / 4.0) * Math.PI) Then
            Return Direction.Down
        ElseIf Angle >= ((7.0 / 4.0) * Math.PI) Then
            Return Direction.Right
        Else
            ' Only a NaN angle, for which every comparison is false, reaches this branch.
            Throw New NopeException("Irgendwo hat sich ein Wert durchgeschlichen.")
        End If
    End Function

#End Region
End Class
End Namespace
