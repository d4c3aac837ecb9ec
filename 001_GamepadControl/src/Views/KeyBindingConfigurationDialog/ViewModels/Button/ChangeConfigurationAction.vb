' Edits a button action that switches to another configuration, through a sub-view model that
' ViewModelFor ties to that action type. It keeps a typed reference to the action and counts as
' valid only once a target configuration is set. IsValid is linked to the action's
' TargetConfiguration so that it refreshes when the user picks one.
Imports GamepadControl.Commands
Imports GamepadControl.KeyBinding.Actions.Button
Imports GamepadControl.KeyBinding.Configurations
Imports DrateVo.Windows
Imports DrateVo.Wpf
Imports DrateVo.Wpf.Dependency

Namespace Views.KeyBindingConfigurationDialog.ViewModels.Button
<ViewModelFor(GetType(GamepadControl.KeyBinding.Actions.Button.ChangeConfigurationAction))> _
Public Class ChangeConfigurationAction
    Inherits KeyBindingConfigurationDialogSubViewModel

    Private _CastedTarget As GamepadControl.KeyBinding.Actions.Button.ChangeConfigurationAction

    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            Return CastedTarget.TargetConfiguration IsNot Nothing
        End Get
    End Property

#Region "DependencyProperty : CastedTarget"
    Public ReadOnly Property CastedTarget As GamepadControl.KeyBinding.Actions.Button.ChangeConfigurationAction
        Get
            Return _CastedTarget
        End Get
    End Property
#End Region

    Public Sub New(NewTarget As GamepadControl.KeyBinding.Actions.Button.ChangeConfigurationAction)
        MyBase.New(NewTarget)
        _CastedTarget = NewTarget

        ' IsValid reads the action directly rather than a field of this class, so this link is
        ' what lets the dialog see the change.
        Me.AddExternalPropertyDependency("IsValid", _CastedTarget, New String() {"TargetConfiguration"})
    End Sub


End Class
End Namespace
