' Edits a button action that sends a keyboard key, showing its character as editable text along
' with flags that choose which input is visible and whether the entry is valid. The typed text is
' copied into the action's Character only when it is exactly one character long. Otherwise the
' action keeps its last character and CharacterTextIsValid turns false. Visibility and validity
' follow the action's Mode and refresh through dependencies on CharacterText and on Mode.
Imports GamepadControl.Commands
Imports GamepadControl.KeyBinding.Actions
Imports GamepadControl.KeyBinding.Actions.Button
Imports GamepadControl.KeyBinding.Configurations
Imports DrateVo.Windows
Imports DrateVo.Wpf
Imports DrateVo.Wpf.Dependency

Namespace Views.KeyBindingConfigurationDialog.ViewModels.Button
<ViewModelFor(GetType(GamepadControl.KeyBinding.Actions.Button.KeyboardKeyAction))> _
Public Class KeyboardKeyAction
    Inherits KeyBindingConfigurationDialogSubViewModel

    Private _CastedTarget As GamepadControl.KeyBinding.Actions.Button.KeyboardKeyAction

    <Dependency(New String() {"CharacterTextIsValid"})> _
    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            Return CharacterTextIsValid
        End Get
    End Property

    Private _CharacterText As String = "a"
    Public Property CharacterText As String
        Get
            Return _CharacterText
        End Get
        Set(value As String)
            If ExtendedChangeIfDifferent(_CharacterText, value, "CharacterText") Then
                ' Text like "ab" or an empty text leaves Character unchanged; only the validity
                ' flag reports the problem.
                If _CharacterText.Length = 1 Then
                    CastedTarget.Character = _CharacterText(0)
                End If
            End If
        End Set
    End Property
    <Dependency(New String() {"CharacterText"})> _
    Public ReadOnly Property CharacterTextIsValid As Boolean
        Get
            ' In virtual-key mode the text is ignored, so any length passes; in character mode
            ' only a length of one passes.
            Return CastedTarget.Mode <> KeyboardMode.Character OrElse CharacterText.Length = 1
        End Get
    End Property
    Public ReadOnly Property VirtualKeyInputIsVisible As Boolean
        Get
            Return CastedTarget.Mode = KeyboardMode.VirtualKey
        End Get
    End Property
    Public ReadOnly Property CharacterInputIsVisible As Boolean
        Get
            Return CastedTarget.Mode = KeyboardMode.Character
        End Get
    End Property


#Region "DependencyProperty : CastedTarget"
    Public ReadOnly Property CastedTarget As GamepadControl.KeyBinding.Actions.Button.KeyboardKeyAction
        Get
            Return _CastedTarget
        End Get
    End Property
#End Region

    Public Sub New(NewTarget As GamepadControl.KeyBinding.Actions.Button.KeyboardKeyAction)
        MyBase.New(NewTarget)
        _CastedTarget = NewTarget

        ' Both visibility flags and the text's validity follow the action's Mode, so they are tied
        ' to it to refresh when the mode changes.
        Me.AddExternalPropertyDependency("VirtualKeyInputIsVisible", CastedTarget, New String() {"Mode"})
        Me.AddExternalPropertyDependency("CharacterInputIsVisible", CastedTarget, New String() {"Mode"})
        Me.AddExternalPropertyDependency("CharacterTextIsValid", CastedTarget, New String() {"Mode"})

        ' Seeds the text from the action's current character through the field, so the setter's
        ' notification and write-back are skipped.
        _CharacterText = CStr(_CastedTarget.Character)
    End Sub

End Class
End Namespace
