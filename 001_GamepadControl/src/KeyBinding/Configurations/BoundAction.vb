' Pairs one gamepad input with the action it runs, defaulting to input A. It re-raises the current
' action's PublicAction with itself as sender and moves its subscription whenever Action is
' replaced, so listeners subscribe once to the BoundAction instead of to each action.
Imports DrateVo

Namespace KeyBinding.Configurations
Public Class BoundAction
    Inherits Wpf.NotifyPropertyChanged

    Public Event PublicAction As EventHandler(Of KeyBinding.Actions.KeyBindingPublicActionEventArgs)
    Protected Sub OnPublicAction(e As KeyBinding.Actions.KeyBindingPublicActionEventArgs)
        RaiseEvent PublicAction(Me, e)
    End Sub

    Public Property Input As GamepadData.GamepadInput
        Get
            Return _Input
        End Get
        Set(value As GamepadData.GamepadInput)
            ExtendedChangeIfDifferent(_Input, value, "Input")
        End Set
    End Property
    Private _Input As GamepadData.GamepadInput = GamepadData.GamepadInput.A
    Public Property Action As KeyBinding.Actions.KeyBindingAction
        Get
            Return _Action
        End Get
        Set(value As KeyBinding.Actions.KeyBindingAction)
            Dim OldAction As KeyBinding.Actions.KeyBindingAction = _Action
            ' The old handler is removed only after a real change, so reassigning the same action
            ' leaves exactly one subscription.
            If ExtendedChangeIfDifferent(_Action, value, "Action") Then
                If OldAction IsNot Nothing Then RemoveHandler OldAction.PublicAction, AddressOf Action_PublicAction
                If value IsNot Nothing Then AddHandler value.PublicAction, AddressOf Action_PublicAction
            End If
        End Set
    End Property
    Private _Action As KeyBinding.Actions.KeyBindingAction = Nothing
    Private Sub Action_PublicAction(sender As Object, e As KeyBinding.Actions.KeyBindingPublicActionEventArgs)
        OnPublicAction(e)
    End Sub


    ''' <summary>
    ''' Copies Input and clones Action, so the copy gets its own forwarding subscription through the
    ''' Action setter.
    ''' </summary>
    Public Function Clone() As BoundAction
        Return New BoundAction() With {
            .Input = Input,
            .Action = Action.Clone()
        }
    End Function
    
End Class
End Namespace
