Imports System.Globalization
Imports System.Threading
Imports GamepadControl.GamepadData
Imports GamepadControl.KeyBinding.Actions
Imports GamepadControl.KeyBinding.Actions.Button
Imports GamepadControl.KeyBinding.Actions.Stick
Imports GamepadControl.KeyBinding.Actions.Trigger
Imports GamepadControl.KeyBinding.Configurations
Imports GamepadControl.KeyBinding.Serialization
Imports GamepadControl.Native.SendInput

''' <summary>
''' Round-trips configurations through SettingsFile and checks what deserialization refuses.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub StickActionsComeBackOnAGermanSystem()
        Dim Saved = Thread.CurrentThread.CurrentCulture
        ' German formatting writes 2.5 as "2,5", so the saved speed must load back whatever the
        ' current culture is.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim Configuration As New KeyBindingConfiguration With {.Name = "Sticks"}
            Configuration.Actions.Add(New BoundAction With {.Input = GamepadInput.LeftStick, .Action = New MouseMoveAction With {.SlopeMode = SlopeMode.OnePointFive, .Speed = 2.5, .InvertY = True}})
            Configuration.Actions.Add(New BoundAction With {.Input = GamepadInput.RightStick, .Action = New MouseWheelAction With {.Speed = 30, .InvertX = True}})

            Dim Loaded = SettingsFile.Load(SettingsFile.Save({Configuration})).Single.Actions

            Dim Move = DirectCast(Loaded(0).Action, MouseMoveAction)
            Assert.Equal(GamepadInput.LeftStick, Loaded(0).Input)
            ' Speed is compared in invariant form; InvertX was never set and comes back False.
            Assert.Equal({SlopeMode.OnePointFive.ToString, "2.5", "False", "True"}, {Move.SlopeMode.ToString, Move.Speed.ToString(CultureInfo.InvariantCulture), Move.InvertX.ToString, Move.InvertY.ToString})
            Dim Wheel = DirectCast(Loaded(1).Action, MouseWheelAction)
            Assert.Equal({"30", "True", "False"}, {Wheel.Speed.ToString, Wheel.InvertX.ToString, Wheel.InvertY.ToString})
        Finally
            ' Restored even on failure, since the culture stays on the thread for the tests that
            ' follow.
            Thread.CurrentThread.CurrentCulture = Saved
        End Try
    End Sub

    <Fact>
    Public Sub ARemovedTargetIsClearedInsideNestedActionsSoSavingWorks()
        Dim Removed As New KeyBindingConfiguration With {.Name = "Weg"}
        Dim Change As New ChangeConfigurationAction With {.TargetConfiguration = Removed}
        Dim Multi As New MultiAction
        Multi.UpActions.Add(New MultiActionSubAction With {.Name = "Wechsel", .Action = Change})
        Dim Remaining As New KeyBindingConfiguration
        Remaining.Actions.Add(New BoundAction With {.Input = GamepadInput.A, .Action = Multi})

        ' Saving fails while a nested action still names a configuration that is not being saved.
        Assert.Throws(Of KeyNotFoundException)(Function() SettingsFile.Save({Remaining}))
        For Each Entry In Remaining.Actions
            ' Replacing with Nothing reaches the ChangeConfigurationAction inside the
            ' MultiAction's up steps.
            Entry.Action.ReplaceReferencedConfiguration(Removed, Nothing)
        Next

        Assert.Null(Change.TargetConfiguration)
        Dim Loaded = DirectCast(SettingsFile.Load(SettingsFile.Save({Remaining})).Single.Actions.Single.Action, MultiAction)
        ' A missing target is saved and loaded back as Nothing.
        Assert.Null(DirectCast(Loaded.UpActions.Single.Action, ChangeConfigurationAction).TargetConfiguration)
    End Sub

    <Fact>
    Public Sub EveryActionTypeNestedAndAcrossConfigurationsComesBackEqual()
        ' The setup covers every action type, a MultiAction nested in a MultiAction with a
        ' SequenceAction below, references between the two configurations in both directions, a
        ' reference from Home's sequence back to Home, and a change without a target.
        Dim Home As New KeyBindingConfiguration With {.Name = "Start"}
        Dim Game As New KeyBindingConfiguration With {.Name = "Spiel"}
        Dim Sequence As New SequenceAction With {.ReverseOrderOnKeyUp = False}
        Sequence.Actions.Add(New SequenceActionSubAction With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.Character, .Character = "ä"c}})
        Sequence.Actions.Add(New SequenceActionSubAction With {.Action = New ChangeConfigurationAction With {.TargetConfiguration = Home}})
        Dim Inner As New MultiAction
        Inner.LeftActions.Add(New MultiActionSubAction With {.Name = "Folge", .Action = Sequence})
        Dim Outer As New MultiAction
        Outer.UpActions.Add(New MultiActionSubAction With {.Name = "Mehr", .Action = Inner})
        Outer.DownActions.Add(New MultiActionSubAction With {.Name = "Links", .Action = New MouseMoveByIntervalAction With {.Direction = Direction.Left, .Steps = 7}})
        Outer.RightActions.Add(New MultiActionSubAction With {.Name = "Start", .Action = New RunProgramAction With {.FilePath = "C:\Werkzeug.exe", .Arguments = "-a ""b c""", .IgnoreNonExistingFilePath = True}})
        Home.Actions.Add(New BoundAction With {.Input = GamepadInput.A, .Action = Outer})
        Home.Actions.Add(New BoundAction With {.Input = GamepadInput.B, .Action = New MouseButtonAction With {.Button = MouseButton.Middle}})
        Home.Actions.Add(New BoundAction With {.Input = GamepadInput.X, .Action = New ChangeConfigurationAction With {.TargetConfiguration = Game}})
        Home.Actions.Add(New BoundAction With {.Input = GamepadInput.LeftStick, .Action = New MouseMoveAction With {.SlopeMode = SlopeMode.Quadratic, .Speed = 0.75}})
        Home.Actions.Add(New BoundAction With {.Input = GamepadInput.RightStick, .Action = New MouseWheelAction With {.Speed = 3, .InvertY = True}})
        Home.Actions.Add(New BoundAction With {.Input = GamepadInput.LeftTrigger, .Action = New DebugTriggerAction})
        Game.Actions.Add(New BoundAction With {.Input = GamepadInput.Start, .Action = New ChangeConfigurationAction With {.TargetConfiguration = Home}})
        Game.Actions.Add(New BoundAction With {.Input = GamepadInput.Y, .Action = New KeyboardKeyAction With {.VirtualKey = VirtualKey.F5}})
        ' Without a target, as a cleared reference leaves it.
        Game.Actions.Add(New BoundAction With {.Input = GamepadInput.Back, .Action = New ChangeConfigurationAction})

        Dim Saved = SettingsFile.Save({Home, Game})
        Dim Loaded = SettingsFile.Load(Saved)

        ' Saving the loaded configurations must give identical XML, which holds because
        ' SettingsFile numbers identifiers by position; the saved XML is the failure message.
        Assert.True(XNode.DeepEquals(Saved, SettingsFile.Save(Loaded)), Saved.ToString)
        ' Loaded(0).Actions(2) is Home's X binding, which must point at the loaded Game itself.
        Assert.Same(Loaded(1), DirectCast(Loaded(0).Actions(2).Action, ChangeConfigurationAction).TargetConfiguration)
        ' Game's Start binding points back at the loaded Home.
        Assert.Same(Loaded(0), DirectCast(Loaded(1).Actions(0).Action, ChangeConfigurationAction).TargetConfiguration)
    End Sub

    <Fact>
    Public Sub AnUnknownElementAndAStickActionInASequenceAreRefused()
        Dim Context As New DeserializationContext
        ' An element name with no matching action type is an ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() Context.DeserializeAction(<Unbekannt/>))
        Dim Refused = Assert.Throws(Of Reflection.TargetInvocationException)(
            Function() Context.DeserializeAction(<SequenceAction ReverseOrderOnKeyUp="true"><Actions><%= New MouseMoveAction().Serialize(Nothing) %></Actions></SequenceAction>))
        ' The DeserializationException arrives wrapped in a TargetInvocationException, which shows
        ' it was thrown inside a member called through reflection.
        Assert.IsType(Of DeserializationException)(Refused.InnerException)
    End Sub

End Class
