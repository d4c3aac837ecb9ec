Imports System.Globalization
Imports System.Threading
Imports GamepadControl.GamepadData
Imports GamepadControl.KeyBinding.Actions.Button
Imports GamepadControl.KeyBinding.Actions.Stick
Imports GamepadControl.KeyBinding.Configurations

Public Class SettingsTests

    <Fact>
    Public Sub StickActionsComeBackOnAGermanSystem()
        Dim Saved = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim Configuration As New KeyBindingConfiguration With {.Name = "Sticks"}
            Configuration.Actions.Add(New BoundAction With {.Input = GamepadInput.LeftStick, .Action = New MouseMoveAction With {.SlopeMode = SlopeMode.OnePointFive, .Speed = 2.5, .InvertY = True}})
            Configuration.Actions.Add(New BoundAction With {.Input = GamepadInput.RightStick, .Action = New MouseWheelAction With {.Speed = 30, .InvertX = True}})

            Dim Loaded = SettingsFile.Load(SettingsFile.Save({Configuration})).Single.Actions

            Dim Move = DirectCast(Loaded(0).Action, MouseMoveAction)
            Assert.Equal(GamepadInput.LeftStick, Loaded(0).Input)
            Assert.Equal({SlopeMode.OnePointFive.ToString, "2.5", "False", "True"}, {Move.SlopeMode.ToString, Move.Speed.ToString(CultureInfo.InvariantCulture), Move.InvertX.ToString, Move.InvertY.ToString})
            Dim Wheel = DirectCast(Loaded(1).Action, MouseWheelAction)
            Assert.Equal({"30", "True", "False"}, {Wheel.Speed.ToString, Wheel.InvertX.ToString, Wheel.InvertY.ToString})
        Finally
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

        Assert.Throws(Of KeyNotFoundException)(Function() SettingsFile.Save({Remaining}))
        For Each Entry In Remaining.Actions
            Entry.Action.ReplaceReferencedConfiguration(Removed, Nothing)
        Next

        Assert.Null(Change.TargetConfiguration)
        Dim Loaded = DirectCast(SettingsFile.Load(SettingsFile.Save({Remaining})).Single.Actions.Single.Action, MultiAction)
        Assert.Null(DirectCast(Loaded.UpActions.Single.Action, ChangeConfigurationAction).TargetConfiguration)
    End Sub

End Class
