' Models one player's gamepad. The XInput slot to poll is read from an attribute on the
' PlayerNumber enum field. Each call to UpdateStateAndApplyConfigurationForButtonActions polls
' that slot and refreshes IsConnected. It then hands the state either to a temporary interceptor
' or to every action of the current configuration. Each configured input is routed by the kind
' attribute on its enum field to a button, stick or trigger action. The action is cast directly to
' the matching base type, so an action whose class does not fit its input kind makes the cast
' throw.
Imports GamepadControl.XInput
Imports GamepadControl.KeyBinding.Actions
Imports GamepadControl.KeyBinding.Actions.Trigger
Imports GamepadControl.KeyBinding.Actions.Stick
Imports GamepadControl.KeyBinding.Actions.Button
Imports GamepadControl.KeyBinding.Configurations
Imports DrateVo.Extensions
Imports DrateVo.Wpf

Namespace GamepadData
Public Class Gamepad
    Inherits NotifyPropertyChanged

    Public ReadOnly Property PlayerNumber As PlayerNumber

    Private _XInputPlayerIndex As PlayerIndex
    ''' <summary>The true index within the player indexes for gamepads (which do NOT start at zero...).</summary>
    Public ReadOnly Property XInputPlayerIndex As PlayerIndex
        <DebuggerStepThrough()>
        Get
            Return _XInputPlayerIndex
        End Get
    End Property

    Public Sub New(NewPlayerNumber As PlayerNumber)
        _PlayerNumber = NewPlayerNumber

        ' The mapping lives on the enum field's XInputPlayerIndexAttribute, so every PlayerNumber
        ' value used here needs that attribute.
        _XInputPlayerIndex = _PlayerNumber.GetFieldAttribute(Of XInputPlayerIndexAttribute).PlayerIndex
    End Sub

    Private _IsConnected As Boolean = False
    ''' <summary>Whether or not the gamepad is connected.</summary>
    Public Property IsConnected As Boolean
        Get
            Return _IsConnected
        End Get
        Private Set(value As Boolean)
            Me.ExtendedChangeIfDifferent(_IsConnected, value, "IsConnected")
        End Set
    End Property

    Private _IsActive As Boolean = False
    ''' <summary>Whether or not the gamepad is active, meaning: whether or not to read from it and ifso whether or not to process buttons and such.</summary>
    Public Property IsActive As Boolean
        Get
            Return _IsActive
        End Get
        Set(value As Boolean)
            Me.ExtendedChangeIfDifferent(_IsActive, value, "IsActive")
        End Set
    End Property

    Private _Configuration As KeyBindingConfiguration = Nothing
    ''' <summary>Holds the current configuration for this gamepad.</summary>
    Public Property Configuration As KeyBindingConfiguration
        Get
            Return _Configuration
        End Get
        Set(value As KeyBindingConfiguration)
            Me.ExtendedChangeIfDifferent(_Configuration, value, "Configuration")
        End Set
    End Property

    Private _TemporaryInterceptor As ITemporaryGamepadStateInterceptor = Nothing
    Public Property TemporaryInterceptor As ITemporaryGamepadStateInterceptor
        Get
            Return _TemporaryInterceptor
        End Get
        Set(value As ITemporaryGamepadStateInterceptor)
            Me.ExtendedChangeIfDifferent(_TemporaryInterceptor, value, "TemporaryInterceptor")
        End Set
    End Property

    Private Function GetCurrentXnaState() As IGamepadState
        ' In the designer no XInput polling happens and the result is Nothing.
        If ViewModelBase.IsInDesignMode Then Return Nothing
        Return GamepadControl.XInput.Gamepad.GetState(Me.XInputPlayerIndex)
    End Function
    Public Sub UpdateStateAndApplyConfigurationForButtonActions()
        ' Without this early exit, the Nothing state returned in design mode would be dereferenced
        ' on the next line.
        If ViewModelBase.IsInDesignMode Then Exit Sub
        Dim CurrentXnaState = GetCurrentXnaState()

        ' Updated before the IsActive and Configuration checks, so connection status stays current
        ' even for inactive or unconfigured pads.
        Me.IsConnected = CurrentXnaState.IsConnected

        If Not Me.IsActive Then Exit Sub
        If Me.Configuration Is Nothing Then Exit Sub

        ' An interceptor takes over the whole poll, even when the pad is disconnected; no
        ' configured action sees the state while it is set.
        If TemporaryInterceptor IsNot Nothing Then
            TemporaryInterceptor.Intercept(Me, CurrentXnaState)
            Exit Sub
        End If

        ' While disconnected, actions get no updates, so button actions keep whatever down state
        ' they last saw.
        If Not Me.IsConnected Then Exit Sub

        For Each action In Me.Configuration.Actions

            ' A kind with no Case below is skipped silently; each branch reads a second attribute
            ' from the same enum field to pick the XInput button, stick or trigger.
            Select Case action.Input.GetFieldAttribute(Of GamepadInputKindAttribute).Kind

                Case GamepadInputKind.Button

                    Dim Button = action.Input.GetFieldAttribute(Of XInputButtonAttribute).Button
                    DirectCast(action.Action, ButtonKeyBindingActionBase).UpdateIsButtonDown(CurrentXnaState.GetButtonIsDown(Button), Me)

                Case GamepadInputKind.Stick

                    Dim Stick = action.Input.GetFieldAttribute(Of XInputStickAttribute).Stick
                    DirectCast(action.Action, StickKeyBindingActionBase).UpdateStickValue(CurrentXnaState.GetStickValue(Stick), Me)

                Case GamepadInputKind.Trigger

                    Dim Trigger = action.Input.GetFieldAttribute(Of XInputTriggerAttribute).Trigger
                    DirectCast(action.Action, TriggerKeyBindingAction).UpdateTriggerValue(CurrentXnaState.GetTriggerValue(Trigger), Me)
            End Select
        Next


    End Sub

End Class
End Namespace
