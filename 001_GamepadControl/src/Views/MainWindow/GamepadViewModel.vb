' Wraps a Gamepad for binding, adding nothing to the base view model.
Imports GamepadControl.GamepadData
Imports DrateVo.Wpf

Namespace Views.MainWindow
Public Class GamepadViewModel
    Inherits ViewModelBase(Of Gamepad)

    Public Sub New(NewTarget As Gamepad)
        MyBase.New(NewTarget)
    End Sub
End Class
End Namespace
