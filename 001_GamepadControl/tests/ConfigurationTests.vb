' Checks that cloning a key binding configuration keeps its name and its single binding's input
' and character, while the copy shares neither the binding object nor its action with the
' original.
Imports GamepadControl.GamepadData
Imports GamepadControl.KeyBinding.Actions.Button
Imports GamepadControl.KeyBinding.Configurations

Public Class ConfigurationTests

    <Fact>
    Public Sub CloneKeepsTheActionsButSharesNone()
        Dim Original As New KeyBindingConfiguration With {.Name = "Spiel"}
        Original.Actions.Add(New BoundAction With {.Input = GamepadInput.B, .Action = New KeyboardKeyAction With {.Mode = KeyboardMode.Character, .Character = "z"c}})

        Dim Copy = Original.Clone()

        Assert.Equal("Spiel", Copy.Name)
        Dim CopiedBinding = Assert.Single(Copy.Actions)
        ' Both reference checks are needed, because a copy could hold new bindings that still
        ' point at the original's action objects.
        Assert.NotSame(Original.Actions(0), CopiedBinding)
        Assert.NotSame(Original.Actions(0).Action, CopiedBinding.Action)
        Assert.Equal(GamepadInput.B, CopiedBinding.Input)
        Assert.Equal("z"c, DirectCast(CopiedBinding.Action, KeyboardKeyAction).Character)
    End Sub

End Class
