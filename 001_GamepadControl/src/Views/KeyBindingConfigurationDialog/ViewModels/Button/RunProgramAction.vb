' Supplies the settings view model for a run-program button action, whose validity rests only on
' whether the configured file path is acceptable.
Imports DrateVo.Wpf

Namespace Views.KeyBindingConfigurationDialog.ViewModels.Button
    ''' <summary>
    ''' Represents the ViewModel for a keybinding.
    ''' </summary>
    <ViewModelFor(GetType(KeyBinding.Actions.Button.RunProgramAction))> _
    Public Class RunProgramAction
        Inherits KeyBindingConfigurationDialogSubViewModel

        Private _CastedTarget As KeyBinding.Actions.Button.RunProgramAction

        ''' <summary>
        ''' IsValid just mirrors FilePathIsValid, so path notices flow through to IsValid.
        ''' </summary>
        <Dependency("FilePathIsValid")>
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return Me.FilePathIsValid()
            End Get
        End Property


        ''' <summary>
        ''' Gets whether the file path is valid.
        ''' </summary>
        Public ReadOnly Property FilePathIsValid As Boolean
            Get
                ' File.Exists returns False for a missing, empty or null path, so such a path is
                ' invalid unless IgnoreNonExistingFilePath is set. The check runs on each read, so
                ' a file that appears or vanishes later is seen only when a property change
                ' prompts a new read.
                If Me.CastedTarget.IgnoreNonExistingFilePath = False AndAlso IO.File.Exists(Me.CastedTarget.FilePath) = False Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the binding's action, already cast to the proper type.
        ''' </summary>
        Public ReadOnly Property CastedTarget As KeyBinding.Actions.Button.RunProgramAction
            Get
                Return Me._CastedTarget
            End Get
        End Property

        Public Sub New(ByVal NewTarget As KeyBinding.Actions.Button.RunProgramAction)
            MyBase.New(NewTarget)
            Me._CastedTarget = NewTarget

            ' Editing either the path or the ignore flag re-announces FilePathIsValid.
            Me.AddExternalPropertyDependency("FilePathIsValid", Me._CastedTarget, "FilePath")
            Me.AddExternalPropertyDependency("FilePathIsValid", Me._CastedTarget, "IgnoreNonExistingFilePath")
        End Sub

    End Class
End Namespace
