Imports GamepadControl.GamepadData
Imports GamepadControl.KeyBinding.Actions.Button
Imports GamepadControl.KeyBinding.Actions.Trigger
Imports GamepadControl.KeyBinding.Actions.Stick
Imports GamepadControl.KeyBinding.Configurations
Imports GamepadControl.Views.DebugGamepadStatesWindow
Imports GamepadControl.Views.KeyBindingConfigurationDialog
Imports Editors = GamepadControl.Views.KeyBindingConfigurationDialog.ViewModels.Button

''' <summary>
''' Exercises the dialog's view models. BoundActionViewModel offers action types by input kind and
''' creates the chosen action on its binding together with a matching editor. It reports IsValid
''' from that editor's rules and announces changes through PropertyChanged.
''' </summary>
Public Class EditorTests

    <Fact>
    Public Sub AStickBindingOffersStickActionsAndFollowsAnInvalidSpeed()
        Dim ViewModel As New BoundActionViewModel(New BoundAction With {.Input = GamepadInput.LeftStick})
        ' A stick binding offers exactly these two types; the list is ordered by name before
        ' comparing.
        Assert.Equal({GetType(MouseMoveAction), GetType(MouseWheelAction)}, ViewModel.AvailableActionTypes.OrderBy(Function(t) t.Name))

        ' ToList fixes the set of types before the selection changes inside the loop.
        For Each StickActionType In ViewModel.AvailableActionTypes.ToList
            ViewModel.SelectedActionType = StickActionType
            Dim Notices As New List(Of String)
            ' Subscribed after the type is chosen, so this list records only what the speed edit
            ' announces.
            AddHandler ViewModel.PropertyChanged, Sub(s, e) Notices.Add(e.PropertyName)
            Assert.True(ViewModel.IsValid)

            ' Late-bound, so the same line sets SpeedText on either editor; "schnell" is not a
            ' number, which makes the speed invalid.
            CallByName(ViewModel.SubViewModel, "SpeedText", CallType.Let, "schnell")

            ' The binding model must re-announce IsValid when its editor's validity changes, or a
            ' binding to it would not update.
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
        ' One notice per player property, named after it and in assignment order.
        Assert.Equal({"Player1Data", "Player2Data", "Player3Data", "Player4Data"}, Notices)
    End Sub

    <Fact>
    Public Sub EditingACloneRedirectsEveryReferenceToTheOriginal()
        ' Original refers to itself through a MultiAction's down step, and Other refers to
        ' Original through a SequenceAction step, so both nested action kinds must pass the
        ' replacement on.
        Dim Original As New KeyBindingConfiguration With {.Name = "Original"}
        Dim Other As New KeyBindingConfiguration
        Dim SelfChange As New ChangeConfigurationAction With {.TargetConfiguration = Original}
        Dim Multi As New MultiAction
        Multi.DownActions.Add(New MultiActionSubAction With {.Action = SelfChange})
        Original.Actions.Add(New BoundAction With {.Input = GamepadInput.A, .Action = Multi})
        Dim OtherChange As New ChangeConfigurationAction With {.TargetConfiguration = Original}
        Dim Sequence As New SequenceAction
        Sequence.Actions.Add(New SequenceActionSubAction With {.Action = OtherChange})
        Other.Actions.Add(New BoundAction With {.Input = GamepadInput.B, .Action = Sequence})

        ' As MainWindow does once the dialog on the clone is confirmed.
        Dim Edited = Original.Clone()
        ' Original is left out, so its actions keep pointing at Original.
        For Each Configuration As KeyBindingConfiguration In {Edited, Other}
            For Each Entry In Configuration.Actions
                Entry.Action.ReplaceReferencedConfiguration(Original, Edited)
            Next
        Next

        ' The single down step of the clone's MultiAction.
        Dim ClonedChange = DirectCast(DirectCast(Edited.Actions.Single.Action, MultiAction).DownActions.Single.Action, ChangeConfigurationAction)
        ' Clone copied the nested action rather than sharing it, so redirecting the copy left
        ' SelfChange pointing at Original.
        Assert.NotSame(SelfChange, ClonedChange)
        Assert.Same(Edited, ClonedChange.TargetConfiguration)
        Assert.Same(Original, SelfChange.TargetConfiguration)
        ' A reference from another configuration follows the edit to the clone.
        Assert.Same(Edited, OtherChange.TargetConfiguration)
    End Sub

    <Fact>
    Public Sub ABindingOffersTheActionTypesOfItsInputAndCreatesTheChosenOneWithItsEditor()
        Dim Binding As New BoundAction With {.Input = GamepadInput.A}
        Dim ViewModel As New BoundActionViewModel(Binding)
        ' All seven button action types, sorted by name before comparing.
        Assert.Equal({"ChangeConfigurationAction", "KeyboardKeyAction", "MouseButtonAction", "MouseMoveByIntervalAction", "MultiAction", "RunProgramAction", "SequenceAction"},
                     ViewModel.AvailableActionTypes.Select(Function(t) t.Name).OrderBy(Function(n) n))
        ' No action type is chosen yet, so the binding is invalid.
        Assert.False(ViewModel.IsValid)

        ViewModel.SelectedActionType = GetType(MouseButtonAction)

        ' Choosing a type sets a new action of that type on the binding itself, not only on the
        ' view model.
        Assert.IsType(Of MouseButtonAction)(Binding.Action)
        ' The editor comes from the Button editors namespace and has the action's class name.
        Assert.IsType(Of Editors.MouseButtonAction)(ViewModel.SubViewModel)
        Assert.True(ViewModel.IsValid)
        Binding.Input = GamepadInput.RightTrigger
        ' AvailableActionTypes follows the binding's current input, so a trigger offers only
        ' DebugTriggerAction.
        Assert.Equal({GetType(DebugTriggerAction)}, ViewModel.AvailableActionTypes)
    End Sub

    <Fact>
    Public Sub ValidityFollowsTheEditorsRules()
        Dim Steps = Editor(Of Editors.MouseMoveByIntervalAction)(GetType(MouseMoveByIntervalAction))
        ' Zero steps is refused; 3 is accepted.
        Steps.Item2.StepsText = "0"
        Assert.False(Steps.Item1.IsValid)
        Steps.Item2.StepsText = "3"
        Assert.True(Steps.Item1.IsValid)

        Dim Key = Editor(Of Editors.KeyboardKeyAction)(GetType(KeyboardKeyAction))
        ' Two characters pass while the mode is not Character.
        Key.Item2.CharacterText = "ab"
        Assert.True(Key.Item1.IsValid)
        Dim Notices As New List(Of String)
        AddHandler Key.Item1.PropertyChanged, Sub(s, e) Notices.Add(e.PropertyName)
        ' Changing the mode on the action itself still announces IsValid through the binding
        ' model.
        Key.Item2.CastedTarget.Mode = KeyboardMode.Character
        Assert.Contains("IsValid", Notices)
        ' In Character mode the text must be a single character, so "ab" now fails.
        Assert.False(Key.Item1.IsValid)
        Key.Item2.CharacterText = "x"
        Assert.True(Key.Item1.IsValid)
        ' A valid text is written into the action's Character.
        Assert.Equal("x"c, Key.Item2.CastedTarget.Character)

        Dim Program = Editor(Of Editors.RunProgramAction)(GetType(RunProgramAction))
        ' A missing file is invalid unless IgnoreNonExistingFilePath is set; an existing path such
        ' as /bin/sh passes without it.
        Program.Item2.CastedTarget.FilePath = "/gibt/es/nicht"
        Assert.False(Program.Item1.IsValid)
        Program.Item2.CastedTarget.IgnoreNonExistingFilePath = True
        Assert.True(Program.Item1.IsValid)
        Program.Item2.CastedTarget.IgnoreNonExistingFilePath = False
        Program.Item2.CastedTarget.FilePath = "/bin/sh"
        Assert.True(Program.Item1.IsValid)

        Dim Change = Editor(Of Editors.ChangeConfigurationAction)(GetType(ChangeConfigurationAction))
        ' A configuration change needs a target.
        Assert.False(Change.Item1.IsValid)
        Change.Item2.CastedTarget.TargetConfiguration = New KeyBindingConfiguration
        Assert.True(Change.Item1.IsValid)

        Dim Multi = Editor(Of Editors.MultiAction)(GetType(MultiAction))
        ' An empty MultiAction is invalid, and so is one whose only step has no type chosen.
        Assert.False(Multi.Item1.IsValid)
        Multi.Item2.AddNewLeftActionCommand.Execute(Nothing)
        Assert.False(Multi.Item1.IsValid)
        Multi.Item2.LeftActions.ViewModels.Single.SelectedActionType = GetType(MouseButtonAction)
        Assert.True(Multi.Item1.IsValid)

        Dim Sequence = Editor(Of Editors.SequenceAction)(GetType(SequenceAction))
        ' Validity reaches into the steps: a step whose ChangeConfigurationAction has no target
        ' keeps the sequence invalid until the target is set on the action.
        Assert.False(Sequence.Item1.IsValid)
        Sequence.Item2.AddNewUpActionCommand.Execute(Nothing)
        Sequence.Item2.Actions.ViewModels.Single.SelectedActionType = GetType(ChangeConfigurationAction)
        Assert.False(Sequence.Item1.IsValid)
        DirectCast(Sequence.Item2.CastedTarget.Actions.Single.Action, ChangeConfigurationAction).TargetConfiguration = New KeyBindingConfiguration
        Assert.True(Sequence.Item1.IsValid)
    End Sub

    <Fact>
    Public Sub StepEditorsAnnounceTheValidityOfTheirChangedSteps()
        Dim Multi = Editor(Of Editors.MultiAction)(GetType(MultiAction))
        Dim Sequence = Editor(Of Editors.SequenceAction)(GetType(SequenceAction))
        ' Maps each editor to the IsValid value it last announced.
        Dim Announced As New Dictionary(Of Object, Boolean)
        For Each StepEditor As ViewModels.KeyBindingConfigurationDialogSubViewModel In {Multi.Item2, Sequence.Item2}
            ' The value a binding reads when IsValid is announced, as the dialog's OK button does.
            AddHandler StepEditor.PropertyChanged, Sub(s, e) If e.PropertyName = "IsValid" Then Announced(StepEditor) = StepEditor.IsValid
        Next

        Multi.Item2.AddNewDownActionCommand.Execute(Nothing)
        Multi.Item2.DownActions.ViewModels.Single.SelectedActionType = GetType(MouseButtonAction)
        Multi.Item2.AddNewLeftActionCommand.Execute(Nothing)
        ' One valid down step plus an untyped left step is announced as invalid.
        Assert.False(Announced(Multi.Item2))
        Multi.Item2.LeftActions.ViewModels.Single.RemoveCommand.Execute(Nothing)
        ' Removing the untyped step must announce validity again, now true.
        Assert.True(Announced(Multi.Item2))

        Sequence.Item2.AddNewUpActionCommand.Execute(Nothing)
        ' A new untyped step in a sequence is announced as invalid at once.
        Assert.False(Announced(Sequence.Item2))
    End Sub

    ''' <summary>
    ''' A button binding whose action of the given type was chosen in the dialog, with its editor.
    ''' </summary>
    Private Shared Function Editor(Of TEditor)(ActionType As Type) As Tuple(Of BoundActionViewModel, TEditor)
        ' X is a button, so the binding offers the button action types.
        Dim ViewModel As New BoundActionViewModel(New BoundAction With {.Input = GamepadInput.X})
        ViewModel.SelectedActionType = ActionType
        ' Going through Object lets the editor be cast to the unconstrained type parameter
        ' TEditor.
        Return Tuple.Create(ViewModel, DirectCast(CObj(ViewModel.SubViewModel), TEditor))
    End Function

End Class
