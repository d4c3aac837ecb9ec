' Edits the speed of a stick mouse-move action through a text box: the typed text is parsed
' straight into the action's Speed, and the result of that parse is what IsValid reports to the
' dialog.
Imports DrateVo.Wpf
Imports GamepadControl.KeyBinding.Actions.Stick

Namespace Views.KeyBindingConfigurationDialog.ViewModels.Stick
<ViewModelFor(GetType(GamepadControl.KeyBinding.Actions.Stick.MouseMoveAction))>
Public Class MouseMoveAction
    Inherits KeyBindingConfigurationDialogSubViewModel

    Private _SpeedText As String = "100"
    Private _SpeedTextIsValid As Boolean = True
    Private _CastedTarget As GamepadControl.KeyBinding.Actions.Stick.MouseMoveAction

    <Dependency("SpeedTextIsValid")>
    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            Return SpeedTextIsValid
        End Get
    End Property

    Public Sub New(NewTarget As GamepadControl.KeyBinding.Actions.Stick.MouseMoveAction)
        MyBase.New(NewTarget)
        _CastedTarget = NewTarget
        ' The text starts from the action's current speed, replacing the "100" field default.
        _SpeedText = _CastedTarget.Speed.ToString
    End Sub

    Public Property SpeedText As String
        Get
            Return _SpeedText
        End Get
        Set(value As String)
            If ExtendedChangeIfDifferent(_SpeedText, value, "SpeedText") Then
                ' TryParse writes its result into Speed even when parsing fails, so "abc" leaves
                ' Speed at 0 and invalid, "0" parses but fails the non-zero check, and "2.5"
                ' stores 2.5 and is valid; parsing follows the current culture.
                SpeedTextIsValid = Double.TryParse(_SpeedText, CastedTarget.Speed) AndAlso CastedTarget.Speed <> 0
            End If
        End Set
    End Property

    Public Property SpeedTextIsValid As Boolean
        Get
            Return _SpeedTextIsValid
        End Get
        Private Set(value As Boolean)
            ' Recomputed only when SpeedText changes, so IsValid reflects the last edit.
            ExtendedChangeIfDifferent(_SpeedTextIsValid, value, "SpeedTextIsValid")
        End Set
    End Property

    Public ReadOnly Property CastedTarget As GamepadControl.KeyBinding.Actions.Stick.MouseMoveAction
        Get
            Return _CastedTarget
        End Get
    End Property
End Class
End Namespace
