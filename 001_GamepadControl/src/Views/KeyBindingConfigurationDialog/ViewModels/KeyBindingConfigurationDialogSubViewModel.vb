' Base for the editors of single key binding actions; each subclass supplies its own IsValid and
' is found by reflection from the action it edits.
Imports DrateVo.Extensions.AttributeExtensions
Imports DrateVo.Wpf
Imports GamepadControl.KeyBinding.Actions

Namespace Views.KeyBindingConfigurationDialog.ViewModels
Public MustInherit Class KeyBindingConfigurationDialogSubViewModel
    Inherits ViewModelBase(Of KeyBindingAction)

    Public Sub New(NewTarget As KeyBindingAction)
        MyBase.New(NewTarget)
    End Sub

    Public MustOverride ReadOnly Property IsValid As Boolean

    Public Shared Function GetViewModelFor(Action As KeyBindingAction) As KeyBindingConfigurationDialogSubViewModel
        ' Picks the subclass whose ViewModelFor attribute names the action's runtime type; Single
        ' throws if no class or several classes match, and each marked class must carry exactly
        ' one such attribute.
        Dim ViewModelType = SubTypesWithAttribute(Of ViewModelForAttribute)(GetType(KeyBindingConfigurationDialogSubViewModel)).Single(Function(X) X.Attributes.Single.TargetType Is Action.GetType).Type
        ' The chosen class needs a public instance constructor taking the action's type, which is
        ' then invoked with the action.
        Dim ConstructorInfo = ViewModelType.GetConstructor(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance, Nothing, {Action.GetType}, Nothing)
        Return DirectCast(ConstructorInfo.Invoke({Action}), KeyBindingConfigurationDialogSubViewModel)
    End Function
End Class
End Namespace
