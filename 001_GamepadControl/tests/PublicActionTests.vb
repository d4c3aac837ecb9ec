Imports GamepadControl.GamepadData
Imports GamepadControl.KeyBinding.Actions
Imports GamepadControl.KeyBinding.Actions.Button
Imports GamepadControl.KeyBinding.Configurations

''' <summary>
''' Checks how button actions raise requests that reach the PublicAction event of the configuration
''' holding them, and that the requests stop once the action is unbound.
''' </summary>
Public Class PublicActionTests

    ''' <summary>Binds Action in a new configuration and collects what reaches the configuration's PublicAction.</summary>
    Private Shared Function Bind(Action As KeyBindingAction, Heard As List(Of KeyBindingPublicActionEventArgs)) As KeyBindingConfiguration
        ' Y is a button input, so any button action can be bound here.
        Dim Configuration As New KeyBindingConfiguration
        Configuration.Actions.Add(New BoundAction With {.Input = GamepadInput.Y, .Action = Action})
        AddHandler Configuration.PublicAction, Sub(s, e) Heard.Add(e)
        Return Configuration
    End Function

    <Fact>
    Public Sub AChangeConfigurationReleaseRequestsItsTarget()
        Dim Target As New KeyBindingConfiguration With {.Name = "Ziel"}
        Dim Change As New ChangeConfigurationAction With {.TargetConfiguration = Target}
        Dim Heard As New List(Of KeyBindingPublicActionEventArgs)
        Bind(Change, Heard)
        Dim Pad As New Gamepad(PlayerNumber.Three)

        ' A press sends no input and raises nothing; the request comes on release.
        Assert.Empty(SendInputLog.Capture(Sub() Change.UpdateIsButtonDown(True, Pad)))
        Assert.Empty(Heard)
        Change.UpdateIsButtonDown(False, Pad)

        ' Exactly one event, carrying the target, the pad that pressed and the action itself.
        Dim Request = Assert.IsType(Of ChangeConfigurationAction.ChangeConfigurationRequestedEventArgs)(Assert.Single(Heard))
        Assert.Same(Target, Request.NewConfiguration)
        Assert.Same(Pad, Request.SenderGamepad)
        Assert.Same(Change, Request.SenderAction)
    End Sub

    <Fact>
    Public Sub AMultiActionReleaseAsksTheConfigurationForAChoice()
        Dim Multi As New MultiAction
        Dim Heard As New List(Of KeyBindingPublicActionEventArgs)
        Bind(Multi, Heard)
        Dim Pad As New Gamepad(PlayerNumber.Two)

        ' As with a configuration change, a press alone raises nothing.
        Multi.UpdateIsButtonDown(True, Pad)
        Assert.Empty(Heard)
        Multi.UpdateIsButtonDown(False, Pad)

        ' The release raises a MultiActionInvokedEventArgs that names the MultiAction and the pad,
        ' not any of its steps.
        Dim Invoked = Assert.IsType(Of MultiAction.MultiActionInvokedEventArgs)(Assert.Single(Heard))
        Assert.Same(Multi, Invoked.SenderAction)
        Assert.Same(Pad, Invoked.SenderGamepad)
    End Sub

    <Fact>
    Public Sub ASubActionsRequestPassesThroughTheMultiActionUnchangedWhileItIsListed()
        Dim Change As New ChangeConfigurationAction With {.TargetConfiguration = New KeyBindingConfiguration}
        Dim Entry As New MultiActionSubAction With {.Name = "Wechsel", .Action = Change}
        Dim Multi As New MultiAction
        Multi.LeftActions.Add(Entry)
        Dim Heard As New List(Of KeyBindingPublicActionEventArgs)
        Bind(Multi, Heard)
        Dim Pad As New Gamepad(PlayerNumber.One)

        ' The selector window taps the chosen sub-action: a press, then a release.
        Change.UpdateIsButtonDown(True, Pad)
        Change.UpdateIsButtonDown(False, Pad)
        Dim Request = Assert.IsType(Of ChangeConfigurationAction.ChangeConfigurationRequestedEventArgs)(Assert.Single(Heard))
        Assert.Same(Change, Request.SenderAction)
        Assert.Same(Change.TargetConfiguration, Request.NewConfiguration)

        ' Taking the step out of the list detaches it, so its next tap adds nothing and Heard
        ' keeps one event.
        Multi.LeftActions.Remove(Entry)
        Change.UpdateIsButtonDown(True, Pad)
        Change.UpdateIsButtonDown(False, Pad)
        Assert.Single(Heard)
    End Sub

    <Fact>
    Public Sub ARemovedOrReplacedBindingNoLongerReachesTheConfiguration()
        Dim Old As New ChangeConfigurationAction, Pad As New Gamepad(PlayerNumber.One)
        Dim Heard As New List(Of KeyBindingPublicActionEventArgs)
        Dim Configuration = Bind(Old, Heard)
        Dim Binding = Configuration.Actions.Single

        ' Replacing the action detaches Old, so its tap goes unheard.
        Binding.Action = New KeyboardKeyAction
        Old.UpdateIsButtonDown(True, Pad)
        Old.UpdateIsButtonDown(False, Pad)
        Dim Current As New ChangeConfigurationAction
        Binding.Action = Current
        ' Removing the binding detaches the action it holds at that moment.
        Configuration.Actions.Remove(Binding)
        Current.UpdateIsButtonDown(True, Pad)
        Current.UpdateIsButtonDown(False, Pad)

        Assert.Empty(Heard)
    End Sub

End Class
