Imports GamepadControl.GamepadData
Imports GamepadControl.KeyBinding.Actions.Stick
Imports GamepadControl.KeyBinding.Configurations
Imports GamepadControl.Views.DebugGamepadStatesWindow
Imports GamepadControl.Views.KeyBindingConfigurationDialog

Public Class EditorTests

    <Fact>
    Public Sub AStickBindingOffersStickActionsAndFollowsAnInvalidSpeed()
        Dim ViewModel As New BoundActionViewModel(New BoundAction With {.Input = GamepadInput.LeftStick})
        Assert.Equal({GetType(MouseMoveAction), GetType(MouseWheelAction)}, ViewModel.AvailableActionTypes.OrderBy(Function(t) t.Name))

        For Each StickActionType In ViewModel.AvailableActionTypes.ToList
            ViewModel.SelectedActionType = StickActionType
            Dim Notices As New List(Of String)
            AddHandler ViewModel.PropertyChanged, Sub(s, e) Notices.Add(e.PropertyName)
            Assert.True(ViewModel.IsValid)

            CallByName(ViewModel.SubViewModel, "SpeedText", CallType.Let, "schnell")

            Assert.Contains("IsValid", Notices)
            Assert.False(ViewModel.IsValid)
        Next
    End Sub

    <Fact>
    Public Sub TheDebugWindowModelAnnouncesNewStates()
        Dim ViewModel As New DebugGamepadStatesWindowViewModel
        Dim Notices As New List(Of String)
        AddHandler ViewModel.PropertyChanged, Sub(s, e) Notices.Add(e.PropertyName)
        ViewModel.Player1Data = "1"
        ViewModel.Player2Data = "2"
        ViewModel.Player3Data = "3"
        ViewModel.Player4Data = "4"
        Assert.Equal({"Player1Data", "Player2Data", "Player3Data", "Player4Data"}, Notices)
    End Sub

End Class
