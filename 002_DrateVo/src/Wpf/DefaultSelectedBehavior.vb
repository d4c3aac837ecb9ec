' Attached property that, when set to True on a control, focuses that control once it has loaded.
' For a TextBox that already has text, it also moves the caret to the end. The change callback
' attaches or detaches the Loaded handler, and the handler rereads the property before acting.
' Nothing is wired up in design mode.
Imports System.Windows
Imports System.Windows.Controls

Namespace Wpf
  Public Class DefaultSelectedBehavior

#Region "IsDefaultSelectedProperty"

    Public Shared ReadOnly IsDefaultSelectedProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsDefaultSelected", GetType(Boolean), GetType(DefaultSelectedBehavior), New PropertyMetadata(False, AddressOf OnIsDefaultSelectedDependencyPropertyChanged))

    Public Shared Function GetIsDefaultSelected(Target As Control) As Boolean
      Return (CBool(Target.GetValue(IsDefaultSelectedProperty)))
    End Function

    Public Shared Sub SetIsDefaultSelected(Target As Control, Value As Boolean)
      Target.SetValue(IsDefaultSelectedProperty, Value)
    End Sub

    Private Shared Sub OnIsDefaultSelectedDependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      ' Only Control targets are handled, because the Loaded handler casts the sender to Control.
      If Not (TypeOf d Is Control) Then Return
      If Not (TypeOf (e.NewValue) Is Boolean) Then Return

      If Not (ViewModelBase.IsInDesignMode) Then
        If CBool(e.NewValue) Then
          AddHandler DirectCast(d, Control).Loaded, AddressOf TargetLoaded
        Else
          RemoveHandler DirectCast(d, Control).Loaded, AddressOf TargetLoaded
        End If
      End If
    End Sub

#End Region

#Region "Events"

    Private Shared Sub TargetLoaded(sender As Object, e As RoutedEventArgs)
      Dim CastTarget As Control = DirectCast(sender, Control)
      ' Loaded can fire again when the control re-enters the visual tree, so the handler checks
      ' the current value instead of trusting the subscription.
      If Not (GetIsDefaultSelected(CastTarget)) Then Return
      CastTarget.Focus()
      Dim CastTextbox As TextBox = TryCast(sender, TextBox)
      If Not (CastTextbox Is Nothing) Then
        If Not (String.IsNullOrEmpty(CastTextbox.Text)) Then
          ' Setting SelectionStart to the text length places the caret after the last character.
          CastTextbox.SelectionStart = CastTextbox.Text.Length
        End If
      End If
    End Sub

#End Region

  End Class
End Namespace
