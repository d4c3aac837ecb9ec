' Wraps one MultiActionSubAction for the selector window and adds an IsSelected flag. The flag
' starts False, and the window view model sets it when its direction and index point at this item.
Namespace Views.MultiActionSelectorWindow
    Public Class MultiActionSubActionViewModel
        Inherits DrateVo.Wpf.ViewModelBase(Of GamepadControl.KeyBinding.Actions.Button.MultiActionSubAction)

        Public Sub New(NewTarget As KeyBinding.Actions.Button.MultiActionSubAction)
            MyBase.New(NewTarget)
        End Sub

        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(ByVal value As Boolean)
                Me.ExtendedChangeIfDifferent(_IsSelected, value, NameOf(IsSelected))
            End Set
        End Property
        Private _IsSelected As Boolean = False
    End Class
End Namespace
