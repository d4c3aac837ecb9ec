' Marks a sub view model class with the action type it edits; GetViewModelFor matches this
' TargetType against an action's runtime type.
Namespace Views.KeyBindingConfigurationDialog.ViewModels
Public Class ViewModelForAttribute
    Inherits Attribute

    Private _TargetType As Type
    Public ReadOnly Property TargetType As Type
        Get
            Return _TargetType
        End Get
    End Property

    Public Sub New(NewTargetType As Type)
        _TargetType = NewTargetType
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("<ViewModelFor({0})>", TargetType)
    End Function
End Class
End Namespace
