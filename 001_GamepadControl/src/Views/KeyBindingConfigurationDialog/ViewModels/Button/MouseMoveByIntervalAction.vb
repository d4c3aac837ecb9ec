' Edits a button action that moves the mouse by a step count, showing that count as text. Each
' change to the text is parsed straight into the action's Steps, and the result sets
' StepsTextIsValid, which drives IsValid through the Dependency attribute.
Imports GamepadControl.Commands
Imports GamepadControl.KeyBinding.Configurations
Imports DrateVo.Windows
Imports DrateVo.Wpf
Imports DrateVo.Wpf.Dependency

Namespace Views.KeyBindingConfigurationDialog.ViewModels.Button
<ViewModelFor(GetType(GamepadControl.KeyBinding.Actions.Button.MouseMoveByIntervalAction))> _
Public Class MouseMoveByIntervalAction
    Inherits KeyBindingConfigurationDialogSubViewModel

    Private _CastedTarget As GamepadControl.KeyBinding.Actions.Button.MouseMoveByIntervalAction

    Private _StepsText As String = "1"
    Public Property StepsText As String
        Get
            Return _StepsText
        End Get
        Set(value As String)
            If ExtendedChangeIfDifferent(_StepsText, value, "StepsText") Then
                ' On a failed parse the action's Steps is set to 0, since TryParse writes its
                ' output either way. So "x" and "0" both end with the flag false, and "5" gives
                ' Steps 5 and true.
                StepsTextIsValid = (Integer.TryParse(_StepsText, CastedTarget.Steps) AndAlso CastedTarget.Steps >= 1)
            End If
        End Set
    End Property
    Private _StepsTextIsValid As Boolean = True
    Public Property StepsTextIsValid As Boolean
        Get
            Return _StepsTextIsValid
        End Get
        Private Set(value As Boolean)
            ExtendedChangeIfDifferent(_StepsTextIsValid, value, "StepsTextIsValid")
        End Set
    End Property

    <Dependency(New String() {"StepsTextIsValid"})> _
    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            Return StepsTextIsValid
        End Get
    End Property

#Region "DependencyProperty : CastedTarget"
    Public ReadOnly Property CastedTarget As GamepadControl.KeyBinding.Actions.Button.MouseMoveByIntervalAction
        Get
            Return _CastedTarget
        End Get
    End Property
#End Region


    Public Sub New(NewTarget As GamepadControl.KeyBinding.Actions.Button.MouseMoveByIntervalAction)
        MyBase.New(NewTarget)
        _CastedTarget = NewTarget
        ' Starts the text from the action's current Steps, bypassing the setter so nothing is
        ' re-parsed or raised; the flag keeps its default of True.
        _StepsText = _CastedTarget.Steps.ToString()
    End Sub


End Class
End Namespace
