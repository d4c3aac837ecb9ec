Imports GamepadControl.KeyBinding.Actions.Button
Imports GamepadControl.KeyBinding.Actions
Imports GamepadControl.KeyBinding.Actions.Stick
Imports GamepadControl.KeyBinding.Configurations
Imports GamepadControl.GamepadData
Imports GamepadControl.Native.SendInput
Imports DrateVo.Extensions

''' <summary>
''' Shared holder of sample gamepads, binding configurations and one multi-action for testing. All
''' three are built together on first access by any of the three properties below, and then reused.
''' </summary>
Public Class DebugData
    ''' <summary>
    ''' Set only as the last step of Initialize. If anything in Initialize throws, it stays False
    ''' and the next property read rebuilds every object from scratch.
    ''' </summary>
    Private Shared IsInitialized As Boolean = False

#Region "Gamepads"
    ''' <summary>
    ''' Holds four gamepads in player order, so index 0 is player One and index 3 is player Four.
    ''' Only Initialize writes it, and it stays Nothing until the first read of one of the three
    ''' properties.
    ''' </summary>
    Private Shared _DebugGamepads As Gamepad()
    ''' <summary>
    ''' Returns the array reference itself, not a copy, so every caller shares the same four Gamepad
    ''' objects. A change made through one caller, such as replacing an element, is seen by every
    ''' later caller, because Initialize does not run again once the flag is True.
    ''' </summary>
    Public Shared ReadOnly Property DebugGamepads As Gamepad()
        Get
            ' Any of the three properties triggers the full build, so the other two are ready
            ' afterwards. Nothing inside Initialize reads these properties; it uses the backing
            ' fields instead. A property read there would re-enter Initialize, because the flag is
            ' still False.
            If Not IsInitialized Then
                ' Fills all three backing fields, not only _DebugGamepads, and sets IsInitialized
                ' only at its very end. If Initialize throws, the exception reaches whoever read
                ' this property and the flag stays False. The next read of any of the three
                ' properties then starts the whole build over.
                Initialize()
            End If

            ' After a successful Initialize this is never Nothing. Players One and Two already
            ' point at configurations 0 and 1, and players Three and Four have no Configuration
            ' assigned by this class.
            Return _DebugGamepads
        End Get
    End Property
#End Region

#Region "Configurations"
    ''' <summary>
    ''' Code in this class refers to entries by index: 0 "Real Configuration", 1
    ''' "Debug-Configuration", 2 "Dolphin", 3 "Disabled", 4 to 6 "Test 2" to "Test 4". Inserting,
    ''' removing or reordering entries silently changes which configuration every
    ''' ChangeConfigurationAction and gamepad below points to.
    ''' </summary>
    Private Shared _DebugConfigurations As KeyBindingConfiguration()
    ''' <summary>
    ''' Uses the same lazy check as DebugGamepads. Reading this property first still builds the
    ''' gamepads and the multi-action, because all three are created in one Initialize call.
    ''' </summary>
    Public Shared ReadOnly Property DebugConfigurations As KeyBindingConfiguration()
        Get
            ' The flag belongs to the class, not to this property. Once any of the three getters
            ' has finished Initialize, this branch is skipped here as well.
            If Not IsInitialized Then
                ' Runs at most once per successful build. A read made while an earlier Initialize
                ' call is still running would start a second, separate build, because the flag is
                ' only set at the end.
                Initialize()
            End If

            ' Returns all seven entries. Indexes 4 to 6 are configurations with a name and no
            ' bindings, and no deferred assignment in Initialize targets them.
            Return _DebugConfigurations
        End Get
    End Property
#End Region

#Region "Actions"
    ''' <summary>
    ''' Configuration 1's LeftBumper binding receives this field's value when the Init loop runs.
    ''' The property and that binding therefore hold the same multi-action.
    ''' </summary>
    Private Shared _DebugMultiAction As MultiAction
    ''' <summary>
    ''' Returns a multi-action with three Up entries (two configuration switches and one mouse
    ''' move). Its Down, Left and Right lists hold two mouse moves each.
    ''' </summary>
    Public Shared ReadOnly Property DebugMultiAction As MultiAction
        Get
            If Not IsInitialized Then
                ' Reading only this property is enough to get Up 1 and Up 2 with their targets
                ' set. Both are resolved in the same Init loop that resolves the gamepads and
                ' configurations.
                Initialize()
            End If

            ' Up 1 and Up 2 here point into the array returned by DebugConfigurations, at indexes
            ' 2 and 3. Reordering that array changes where these sub-actions switch to.
            Return _DebugMultiAction
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Builds gamepads, the multi-action and configurations that point at each other. Some
    ''' references go to _DebugConfigurations, which is only assigned near the end. Each such
    ''' reference is therefore wrapped in a lambda added to Init and run after that assignment.
    ''' Without this, reading _DebugConfigurations(n) earlier would hit a field that is still
    ''' Nothing.
    ''' </summary>
    Private Shared Sub Initialize()
        ' Deferred assignments. Every entry may index into _DebugConfigurations, so none may run
        ' before the array is assigned.
        Dim Init As New List(Of Action)

        ' Player one gets configuration 0 and player two gets configuration 1, both through Init.
        ' Players three and four are inactive and get no Configuration here.
        _DebugGamepads = {
            New Gamepad(PlayerNumber.One) With {.IsActive = True}.ButAlso(Sub(o)
                                                                              ' The lambda does not set the configuration now; it
                                                                              ' only queues a closure on Init. The closure
                                                                              ' captures o, this gamepad, so when the loop runs
                                                                              ' later the assignment lands on player One and not
                                                                              ' on another gamepad built in the same array
                                                                              ' literal.
                                                                              Init.Add(Sub()
                                                                                           ' The index is read when the closure runs, not when
                                                                                           ' it is queued, so it sees the configurations array
                                                                                           ' assigned further down. Index 0 is the entry named
                                                                                           ' "Real Configuration".
                                                                                           o.Configuration = _DebugConfigurations(0)
                                                                                       End Sub)
                                                                          End Sub),
            New Gamepad(PlayerNumber.Two) With {.IsActive = True}.ButAlso(Sub(o)
                                                                              ' Queued second, right after player One's closure.
                                                                              ' The loop runs closures in queue order, but no
                                                                              ' closure reads a value that another one writes, so
                                                                              ' this position does not change the result.
                                                                              Init.Add(Sub()
                                                                                           ' Player Two starts in index 1,
                                                                                           ' "Debug-Configuration". Its A button leads to index
                                                                                           ' 2, and its LeftBumper runs the shared
                                                                                           ' multi-action.
                                                                                           o.Configuration = _DebugConfigurations(1)
                                                                                       End Sub)
                                                                          End Sub),
            New Gamepad(PlayerNumber.Three) With {.IsActive = False},
            New Gamepad(PlayerNumber.Four) With {.IsActive = False}
        }

        ' Built before the configurations array. Up 1 and Up 2 switch to configurations 2 and 3,
        ' so those targets are deferred through Init. The remaining sub-actions have no
        ' cross-references and are set directly.
        _DebugMultiAction = New MultiAction().ButAlso(Sub(o)
                                                          ' The inner lambdas use o2 and o3 rather than o.
                                                          ' Reusing o would shadow the outer multi-action and
                                                          ' add sub-actions to the wrong object.
                                                          o.UpActions.Add(New MultiActionSubAction With {.Name = "Up 1"}.ButAlso(Sub(o2)
                                                                                                                                      ' Builds a new configuration switch and stores it as
                                                                                                                                      ' this sub-action's Action right away. Only its
                                                                                                                                      ' target is left open until the Init loop, so the
                                                                                                                                      ' action exists but this class has not yet assigned
                                                                                                                                      ' TargetConfiguration.
                                                                                                                                      o2.Action = New ChangeConfigurationAction().ButAlso(Sub(o3)
                                                                                                                                                                                              ' o3 is captured once for each
                                                                                                                                                                                              ' ChangeConfigurationAction. Up 1 and Up 2 are
                                                                                                                                                                                              ' queued from the same code pattern, yet each
                                                                                                                                                                                              ' closure writes only to its own action.
                                                                                                                                                                                              Init.Add(Sub()
                                                                                                                                                                                                           ' Resolves Up 1 to index 2. That is the same target
                                                                                                                                                                                                           ' as configuration 1's A button, so player Two can
                                                                                                                                                                                                           ' reach index 2 either way.
                                                                                                                                                                                                           o3.TargetConfiguration = _DebugConfigurations(2)
                                                                                                                                                                                                       End Sub)
                                                                                                                                                                                          End Sub)
                                                                                                                                  End Sub))
                                                          ' Up 2 is added after Up 1, so UpActions ends with
                                                          ' three entries in the order Up 1, Up 2, Up 3. Each
                                                          ' other direction ends with two.
                                                          o.UpActions.Add(New MultiActionSubAction With {.Name = "Up 2"}.ButAlso(Sub(o2)
                                                                                                                                      o2.Action = New ChangeConfigurationAction().ButAlso(Sub(o3)
                                                                                                                                                                                              ' Queued right after Up 1's closure. Both are queued
                                                                                                                                                                                              ' before any configuration exists, which is why
                                                                                                                                                                                              ' neither target can be set inline.
                                                                                                                                                                                              Init.Add(Sub()
                                                                                                                                                                                                           ' Resolves Up 2 to index 3, "Disabled". A gamepad
                                                                                                                                                                                                           ' sent there can leave only with Back, which goes to
                                                                                                                                                                                                           ' index 0 and not to the configuration it came from.
                                                                                                                                                                                                           o3.TargetConfiguration = _DebugConfigurations(3)
                                                                                                                                                                                                       End Sub)
                                                                                                                                                                                          End Sub)
                                                                                                                                  End Sub))
                                                          ' No two mouse-move sub-actions here share a Steps
                                                          ' value (3, 4, 8, 5, 9, 6, 10). The distance moved
                                                          ' therefore shows which one ran.
                                                          o.UpActions.Add(New MultiActionSubAction With {.Name = "Up 3", .Action = New MouseMoveByIntervalAction With {.Direction = Direction.Up, .Steps = 3}})
                                                          ' Down 1 moves 4 steps and Down 2 moves 8, so in the
                                                          ' Down list the second entry moves twice as far as
                                                          ' the first.
                                                          o.DownActions.Add(New MultiActionSubAction With {.Name = "Down 1", .Action = New MouseMoveByIntervalAction With {.Direction = Direction.Down, .Steps = 4}})
                                                          o.DownActions.Add(New MultiActionSubAction With {.Name = "Down 2", .Action = New MouseMoveByIntervalAction With {.Direction = Direction.Down, .Steps = 8}})
                                                          ' Left 1 uses 5 steps, between the Down values 4 and
                                                          ' 8. Every distance in this multi-action is 3 or
                                                          ' more, so none matches the single-step D-pad moves
                                                          ' of configuration 0.
                                                          o.LeftActions.Add(New MultiActionSubAction With {.Name = "Left 1", .Action = New MouseMoveByIntervalAction With {.Direction = Direction.Left, .Steps = 5}})
                                                          o.LeftActions.Add(New MultiActionSubAction With {.Name = "Left 2", .Action = New MouseMoveByIntervalAction With {.Direction = Direction.Left, .Steps = 9}})
                                                          o.RightActions.Add(New MultiActionSubAction With {.Name = "Right 1", .Action = New MouseMoveByIntervalAction With {.Direction = Direction.Right, .Steps = 6}})
                                                          ' In each direction with two moves, the second is 4
                                                          ' steps more than the first: Down 8 minus 4, Left 9
                                                          ' minus 5 and Right 10 minus 6 all give 4.
                                                          o.RightActions.Add(New MultiActionSubAction With {.Name = "Right 2", .Action = New MouseMoveByIntervalAction With {.Direction = Direction.Right, .Steps = 10}})
                                                      End Sub)

        ' Assigned after the gamepads and the multi-action but before the Init loop. Moving this
        ' below the loop, or running the loop earlier, leaves every deferred target as Nothing or
        ' out of reach.
        _DebugConfigurations = {
            New KeyBindingConfiguration With {.Name = "Real Configuration"}.ButAlso(Sub(o)
                                                                                        ' A and X map to left and right mouse buttons. B and
                                                                                        ' Y send Escape and Delete as virtual keys.
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.A, .Action = New MouseButtonAction With {.Button = MouseButton.Left}})
                                                                                        ' X gives the right mouse button here, while
                                                                                        ' configuration 1 binds X to the left button. The
                                                                                        ' same input therefore does something else after
                                                                                        ' player One switches configuration.
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.X, .Action = New MouseButtonAction With {.Button = MouseButton.Right}})
                                                                                        ' B and Y both use KeyboardMode.VirtualKey and set
                                                                                        ' no Character. Configuration 1 binds B to the same
                                                                                        ' ESCAPE key but also sets a Character.
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.B, .Action = New KeyboardKeyAction() With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.ESCAPE}})
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.Y, .Action = New KeyboardKeyAction() With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.DELETE}})

                                                                                        ' The D-pad moves the mouse by a single interval
                                                                                        ' step in each direction.
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.DPadUp, .Action = New MouseMoveByIntervalAction() With {.Direction = Direction.Up, .Steps = 1}})
                                                                                        ' Each D-pad binding uses Steps 1, the smallest
                                                                                        ' count anywhere in this class. Each is its own
                                                                                        ' MouseMoveByIntervalAction instance, so changing
                                                                                        ' one direction leaves the other three as they are.
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.DPadDown, .Action = New MouseMoveByIntervalAction() With {.Direction = Direction.Down, .Steps = 1}})
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.DPadLeft, .Action = New MouseMoveByIntervalAction() With {.Direction = Direction.Left, .Steps = 1}})
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.DPadRight, .Action = New MouseMoveByIntervalAction() With {.Direction = Direction.Right, .Steps = 1}})

                                                                                        ' The right stick click gives the middle mouse
                                                                                        ' button. Tilting the right stick is a separate
                                                                                        ' input, bound to scrolling further down, so the two
                                                                                        ' do not interfere.
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.RightStickButton, .Action = New MouseButtonAction With {.Button = MouseButton.Middle}})
                                                                                        ' Only a Down sub-action is defined, with an
                                                                                        ' absolute file path. IgnoreNonExistingFilePath is
                                                                                        ' not set here, unlike the Start binding in
                                                                                        ' configuration 1.
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.LeftStickButton, .Action = New MultiAction().ButAlso(Sub(o2)
                                                                                                                                                                                                          ' The path is written out in full, with no
                                                                                                                                                                                                          ' environment variable or placeholder in it. Up,
                                                                                                                                                                                                          ' Left and Right get no entries from this lambda, so
                                                                                                                                                                                                          ' only the Down list of this multi-action is filled
                                                                                                                                                                                                          ' here.
                                                                                                                                                                                                          o2.DownActions.Add(New MultiActionSubAction With {.Name = "Bildschirmtastatur", .Action = New RunProgramAction With {.FilePath = "C:\Program Files\Common Files\microsoft shared\ink\TabTip.exe"}})
                                                                                                                                                                                                      End Sub)})

                                                                                        ' Back switches from this configuration to 3
                                                                                        ' ("Disabled"). Configuration 3 has its own Back
                                                                                        ' binding that leads back to 0, so Back cycles
                                                                                        ' between the two.
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.Back, .Action = New ChangeConfigurationAction().ButAlso(Sub(o2)
                                                                                                                                                                                                              ' Queued while the configurations array literal is
                                                                                                                                                                                                              ' still being evaluated. On a first run
                                                                                                                                                                                                              ' _DebugConfigurations is Nothing at this moment,
                                                                                                                                                                                                              ' and on a later run it still holds the previous
                                                                                                                                                                                                              ' run's array. Reading it here instead of inside the
                                                                                                                                                                                                              ' closure would therefore not reach the new entry 3.
                                                                                                                                                                                                              Init.Add(Sub()
                                                                                                                                                                                                                           ' Index 3 is "Disabled". Together with that
                                                                                                                                                                                                                           ' configuration's own Back binding, this makes each
                                                                                                                                                                                                                           ' press of Back alternate player One between 0 and
                                                                                                                                                                                                                           ' 3.
                                                                                                                                                                                                                           o2.TargetConfiguration = _DebugConfigurations(3)
                                                                                                                                                                                                                       End Sub)
                                                                                                                                                                                                          End Sub)})
                                                                                        ' LeftBumper here gets its own multi-action built
                                                                                        ' inline. It is not the shared _DebugMultiAction,
                                                                                        ' which configuration 1 binds to the same input.
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.LeftBumper, .Action = New MultiAction().ButAlso(Sub(o2)
                                                                                                                                                                                                         ' Each direction list gets exactly two entries:
                                                                                                                                                                                                         ' Backspace and Alt+Tab on Left, Enter and NumLock
                                                                                                                                                                                                         ' on Right, F5 and Ctrl+Shift+B on Up, and Alt+F4
                                                                                                                                                                                                         ' and Ctrl+Shift+N on Down.
                                                                                                                                                                                                         o2.LeftActions.Add(New MultiActionSubAction With {.Name = "Backspace", .Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.BACK}})
                                                                                                                                                                                                         ' Modifier keys are listed before the key they
                                                                                                                                                                                                         ' combine with. ReverseOrderOnKeyUp is True for
                                                                                                                                                                                                         ' these sequences, so on release the order runs the
                                                                                                                                                                                                         ' other way, last key first. This sequence sends
                                                                                                                                                                                                         ' LMENU, then TAB.
                                                                                                                                                                                                         o2.LeftActions.Add(New MultiActionSubAction With {.Name = "Alt+Tab", .Action = New SequenceAction With {.ReverseOrderOnKeyUp = True}.ButAlso(Sub(o3)
                                                                                                                                                                                                                                                                                                                                       ' The order of sub-actions comes only from the order
                                                                                                                                                                                                                                                                                                                                       ' of the Add calls. Swapping these two lines would
                                                                                                                                                                                                                                                                                                                                       ' send TAB before the modifier.
                                                                                                                                                                                                                                                                                                                                       o3.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.LMENU}})
                                                                                                                                                                                                                                                                                                                                       o3.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.TAB}})
                                                                                                                                                                                                                                                                                                                                   End Sub)})

                                                                                                                                                                                                         ' Both Right entries are single keys, not sequences:
                                                                                                                                                                                                         ' RETURN for Enter and NUMLOCK for Toggle NumPad.
                                                                                                                                                                                                         ' Right is the only direction in this multi-action
                                                                                                                                                                                                         ' with no sequence.
                                                                                                                                                                                                         o2.RightActions.Add(New MultiActionSubAction With {.Name = "Enter", .Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.RETURN}})
                                                                                                                                                                                                         o2.RightActions.Add(New MultiActionSubAction With {.Name = "Toggle NumPad", .Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.NUMLOCK}})

                                                                                                                                                                                                         ' F5 is a single key here. Configuration 3 also uses
                                                                                                                                                                                                         ' F5, as the first step of its Start sequence.
                                                                                                                                                                                                         o2.UpActions.Add(New MultiActionSubAction With {.Name = "F5", .Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.F5}})
                                                                                                                                                                                                         ' Sends LCONTROL, LSHIFT, then B. With reverse order
                                                                                                                                                                                                         ' on key-up, B is released before the modifiers.
                                                                                                                                                                                                         o2.UpActions.Add(New MultiActionSubAction With {.Name = "Ctrl+Shift+B", .Action = New SequenceAction With {.ReverseOrderOnKeyUp = True}.ButAlso(Sub(o3)
                                                                                                                                                                                                                                                                                                                                                ' No SequenceActionSubAction in this class sets
                                                                                                                                                                                                                                                                                                                                                ' anything but Action. The press order LCONTROL,
                                                                                                                                                                                                                                                                                                                                                ' LSHIFT, B therefore rests entirely on these three
                                                                                                                                                                                                                                                                                                                                                ' Add calls.
                                                                                                                                                                                                                                                                                                                                                o3.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.LCONTROL}})
                                                                                                                                                                                                                                                                                                                                                o3.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.LSHIFT}})
                                                                                                                                                                                                                                                                                                                                                ' Ctrl+Shift+N below repeats this three-key layout
                                                                                                                                                                                                                                                                                                                                                ' with N in place of B. A change to the modifiers
                                                                                                                                                                                                                                                                                                                                                ' has to be made in both sequences to keep them
                                                                                                                                                                                                                                                                                                                                                ' alike.
                                                                                                                                                                                                                                                                                                                                                o3.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.B}})
                                                                                                                                                                                                                                                                                                                                            End Sub)})

                                                                                                                                                                                                         ' Sends LMENU, then F4.
                                                                                                                                                                                                         o2.DownActions.Add(New MultiActionSubAction With {.Name = "Alt+F4", .Action = New SequenceAction With {.ReverseOrderOnKeyUp = True}.ButAlso(Sub(o3)
                                                                                                                                                                                                                                                                                                                                  ' Same two-key pattern as Alt+Tab, with F4 after
                                                                                                                                                                                                                                                                                                                                  ' LMENU in place of TAB.
                                                                                                                                                                                                                                                                                                                                  o3.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.LMENU}})
                                                                                                                                                                                                                                                                                                                                  o3.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.F4}})
                                                                                                                                                                                                                                                                                                                              End Sub)})
                                                                                                                                                                                                         ' Down holds two sequences and no single key. Left
                                                                                                                                                                                                         ' and Up each pair one single key with one sequence,
                                                                                                                                                                                                         ' and Right has no sequence at all.
                                                                                                                                                                                                         o2.DownActions.Add(New MultiActionSubAction With {.Name = "Ctrl+Shift+N", .Action = New SequenceAction With {.ReverseOrderOnKeyUp = True}.ButAlso(Sub(o3)
                                                                                                                                                                                                                                                                                                                                    o3.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.LCONTROL}})
                                                                                                                                                                                                                                                                                                                                    o3.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.LSHIFT}})
                                                                                                                                                                                                                                                                                                                                    o3.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.N}})
                                                                                                                                                                                                                                                                                                                                End Sub)})
                                                                                                                                                                                                     End Sub)})
                                                                                        ' RightBumper sends one virtual key with no
                                                                                        ' modifier. It is the only bumper binding in this
                                                                                        ' configuration that is a plain KeyboardKeyAction,
                                                                                        ' not a multi-action.
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.RightBumper, .Action = New KeyboardKeyAction() With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.D1}})
                                                                                        ' Configurations 0 and 1 use identical stick
                                                                                        ' settings. The left stick moves the mouse with the
                                                                                        ' OnePointFive slope at speed 1600. The right stick
                                                                                        ' scrolls with the Quadratic slope at speed 10000,
                                                                                        ' with only Y inverted. Change both places to keep
                                                                                        ' them in step.
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.LeftStick, .Action = New MouseMoveAction With {.SlopeMode = SlopeMode.OnePointFive, .Speed = 1600, .InvertX = False, .InvertY = False}})
                                                                                        ' Speed 10000 is 6.25 times the 1600 of the left
                                                                                        ' stick's MouseMoveAction. This is the only binding
                                                                                        ' in configuration 0 that sets an Invert flag to
                                                                                        ' True.
                                                                                        o.Actions.Add(New BoundAction With {.Input = GamepadInput.RightStick, .Action = New MouseWheelAction With {.SlopeMode = SlopeMode.Quadratic, .Speed = 10000, .InvertX = False, .InvertY = True}})
                                                                                    End Sub),
            New KeyBindingConfiguration With {.Name = "Debug-Configuration"}.ButAlso(Sub(o)
                                                                                         ' A in the debug configuration switches to
                                                                                         ' configuration 2 ("Dolphin"), deferred because the
                                                                                         ' array does not exist yet.
                                                                                         o.Actions.Add(New BoundAction With {.Input = GamepadInput.A, .Action = New ChangeConfigurationAction().ButAlso(Sub(o2)
                                                                                                                                                                                           ' Configurations 0, 2 and 3 switch with Back, but
                                                                                                                                                                                           ' configuration 1 switches with A and has no Back
                                                                                                                                                                                           ' binding at all.
                                                                                                                                                                                           Init.Add(Sub()
                                                                                                                                                                                                        ' Index 2 has only a Back switch, which goes to 0.
                                                                                                                                                                                                        ' From 0 and 3, Back leads only to each other, so no
                                                                                                                                                                                                        ' binding brings a gamepad back to index 1.
                                                                                                                                                                                                        o2.TargetConfiguration = _DebugConfigurations(2)
                                                                                                                                                                                                    End Sub)
                                                                                                                                                                                       End Sub)})
                                                                                         ' Mode is VirtualKey with ESCAPE, and a Character is
                                                                                         ' set on the same action as well.
                                                                                         o.Actions.Add(New BoundAction With {.Input = GamepadInput.B, .Action = New KeyboardKeyAction() With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.ESCAPE, .Character = "z"c}})
                                                                                         ' X gives the left mouse button here, where
                                                                                         ' configuration 0 uses A for it. A in this
                                                                                         ' configuration is taken by the switch above.
                                                                                         o.Actions.Add(New BoundAction With {.Input = GamepadInput.X, .Action = New MouseButtonAction With {.Button = MouseButton.Left}})
                                                                                         ' Y moves right by 3 steps. That is the same count
                                                                                         ' as Up 3 in the shared multi-action, but in a
                                                                                         ' different direction.
                                                                                         o.Actions.Add(New BoundAction With {.Input = GamepadInput.Y, .Action = New MouseMoveByIntervalAction() With {.Direction = Direction.Right, .Steps = 3}})
                                                                                         ' Uses a bare file name rather than a full path.
                                                                                         ' IgnoreNonExistingFilePath is True on this binding.
                                                                                         o.Actions.Add(New BoundAction With {.Input = GamepadInput.Start, .Action = New RunProgramAction() With {.FilePath = "notepad.exe", .IgnoreNonExistingFilePath = True}})

                                                                                         ' The Action is assigned through Init rather than
                                                                                         ' inline. _DebugMultiAction is already set at this
                                                                                         ' point, because it is built above. The deferral
                                                                                         ' keeps this binding working even if that build
                                                                                         ' order changes.
                                                                                         o.Actions.Add(New BoundAction With {.Input = GamepadInput.LeftBumper}.ButAlso(Sub(o2)
                                                                                                                                                                           ' The BoundAction is created with only Input set.
                                                                                                                                                                           ' Its Action stays unassigned by this class until
                                                                                                                                                                           ' the Init loop runs, so before the loop this
                                                                                                                                                                           ' binding has no action on LeftBumper.
                                                                                                                                                                           Init.Add(Sub()
                                                                                                                                                                                        ' Queued after the Back switch of configuration 0
                                                                                                                                                                                        ' and the A switch of configuration 1, and before
                                                                                                                                                                                        ' the Back switches of 2 and 3. That makes it the
                                                                                                                                                                                        ' seventh of nine closures.
                                                                                                                                                                                        o2.Action = _DebugMultiAction
                                                                                                                                                                                    End Sub)
                                                                                                                                                                       End Sub))

                                                                                         ' Same settings as configuration 0's left-stick
                                                                                         ' binding, but a separate MouseMoveAction instance.
                                                                                         ' Changing a property on one does not change the
                                                                                         ' other.
                                                                                         o.Actions.Add(New BoundAction With {.Input = GamepadInput.LeftStick, .Action = New MouseMoveAction With {.SlopeMode = SlopeMode.OnePointFive, .Speed = 1600, .InvertX = False, .InvertY = False}})
                                                                                         o.Actions.Add(New BoundAction With {.Input = GamepadInput.RightStick, .Action = New MouseWheelAction With {.SlopeMode = SlopeMode.Quadratic, .Speed = 10000, .InvertX = False, .InvertY = True}})

                                                                                         ' Only configuration 1 binds a trigger.
                                                                                         o.Actions.Add(New BoundAction With {.Input = GamepadInput.LeftTrigger, .Action = New Trigger.DebugTriggerAction()})
                                                                                     End Sub),
            New KeyBindingConfiguration With {.Name = "Dolphin"}.ButAlso(Sub(o)

                                                                             ' Back in "Dolphin" returns to configuration 0.
                                                                             ' There is no binding here that leads to
                                                                             ' configuration 1 or 3.
                                                                             o.Actions.Add(New BoundAction With {.Input = GamepadInput.Back, .Action = New ChangeConfigurationAction().ButAlso(Sub(o2)
                                                                                                                                                                                                  ' This closure and the one for configuration 3's
                                                                                                                                                                                                  ' Back are the last two entries queued, and both
                                                                                                                                                                                                  ' target index 0.
                                                                                                                                                                                                  Init.Add(Sub()
                                                                                                                                                                                                               ' Index 0 is also player One's starting
                                                                                                                                                                                                               ' configuration. Back from index 2 therefore leads
                                                                                                                                                                                                               ' to the configuration player One begins in.
                                                                                                                                                                                                               o2.TargetConfiguration = _DebugConfigurations(0)
                                                                                                                                                                                                           End Sub)
                                                                                                                                                                                              End Sub)})

                                                                             ' Only Back, LeftBumper and LeftStickButton are
                                                                             ' bound. Every other input, including the sticks,
                                                                             ' has no action in this configuration.
                                                                             o.Actions.Add(New BoundAction With {.Input = GamepadInput.LeftBumper, .Action = New KeyboardKeyAction() With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.TAB}})

                                                                             ' This multi-action gets entries only in Left and
                                                                             ' Right. Up and Down receive nothing from this
                                                                             ' lambda.
                                                                             o.Actions.Add(New BoundAction With {.Input = GamepadInput.LeftStickButton, .Action = New MultiAction().ButAlso(Sub(o2)
                                                                                                                                                                                                ' Left sends F1 on its own. Right below sends F1
                                                                                                                                                                                                ' inside a sequence after a shift key, so the two
                                                                                                                                                                                                ' differ only by that modifier.
                                                                                                                                                                                                o2.LeftActions.Add(New MultiActionSubAction With {.Name = "Laden", .Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.F1}})
                                                                                                                                                                                                ' Sends SHIFT, then F1, released in reverse order.
                                                                                                                                                                                                ' The Left sub-action of the same multi-action sends
                                                                                                                                                                                                ' F1 alone.
                                                                                                                                                                                                o2.RightActions.Add(New MultiActionSubAction With {.Name = "Speichern", .Action = New SequenceAction With {.ReverseOrderOnKeyUp = True}.ButAlso(Sub(o3)
                                                                                                                                                                                                                                                                                                                        ' Uses VirtualKey.SHIFT, while the other sequences
                                                                                                                                                                                                                                                                                                                        ' in this class use LSHIFT for their shift step.
                                                                                                                                                                                                                                                                                                                        o3.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.SHIFT}})
                                                                                                                                                                                                                                                                                                                        o3.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.F1}})
                                                                                                                                                                                                                                                                                                                    End Sub)})
                                                                                                                                                                                            End Sub)})

                                                                         End Sub),
            New KeyBindingConfiguration With {.Name = "Disabled"}.ButAlso(Sub(o)

                                                                              ' Back is the way out of "Disabled"; it returns to
                                                                              ' configuration 0. Removing this binding leaves the
                                                                              ' gamepad with no input that switches to another
                                                                              ' configuration.
                                                                              o.Actions.Add(New BoundAction With {.Input = GamepadInput.Back, .Action = New ChangeConfigurationAction().ButAlso(Sub(o2)
                                                                                                                                                                                                    ' As with the other Back switches, only the closure
                                                                                                                                                                                                    ' is added now. The ChangeConfigurationAction is
                                                                                                                                                                                                    ' already part of the binding, just without a
                                                                                                                                                                                                    ' target.
                                                                                                                                                                                                    Init.Add(Sub()
                                                                                                                                                                                                                 ' Index 0 again. Back from both 2 and 3 goes to 0
                                                                                                                                                                                                                 ' rather than to each other, so 0 is the common
                                                                                                                                                                                                                 ' return point.
                                                                                                                                                                                                                 o2.TargetConfiguration = _DebugConfigurations(0)
                                                                                                                                                                                                             End Sub)
                                                                                                                                                                                                End Sub)})

                                                                              ' ReverseOrderOnKeyUp is False here, unlike the
                                                                              ' other sequences: F5 is listed first, then Escape,
                                                                              ' and release keeps the listed order.
                                                                              o.Actions.Add(New BoundAction With {.Input = GamepadInput.Start, .Action = New SequenceAction With {.ReverseOrderOnKeyUp = False}.ButAlso(Sub(o2)
                                                                                                                                                                                                                          ' Two sub-actions with no modifier key. Start and
                                                                                                                                                                                                                          ' Back are the only inputs bound in this
                                                                                                                                                                                                                          ' configuration.
                                                                                                                                                                                                                          o2.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.F5}})
                                                                                                                                                                                                                          o2.Actions.Add(New SequenceActionSubAction() With {.Action = New KeyboardKeyAction With {.Mode = KeyboardMode.VirtualKey, .VirtualKey = VirtualKey.ESCAPE}})
                                                                                                                                                                                                                      End Sub)})
                                                                          End Sub),
            New KeyBindingConfiguration With {.Name = "Test 2"},
            New KeyBindingConfiguration With {.Name = "Test 3"},
            New KeyBindingConfiguration With {.Name = "Test 4"}
        }

        ' Runs every deferred cross-reference in the order it was queued. At this point all
        ' targets exist. The targets are gamepads 1 and 2 getting configurations 0 and 1, the
        ' multi-action targets 2 and 3, and the configuration switches 3, 2, 0 and 0. The last
        ' target is the debug LeftBumper action.
        For Each _action In Init
            ' Each closure writes one property and reads only _DebugConfigurations or
            ' _DebugMultiAction, and both are assigned before this loop. If a closure throws, the
            ' remaining closures are skipped and IsInitialized stays False.
            _action()
        Next

        ' Set only after the loop completes, so a caller never sees the objects with unresolved
        ' cross-references.
        IsInitialized = True
    End Sub
End Class
