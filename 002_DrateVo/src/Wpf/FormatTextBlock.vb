' TextBlock whose content comes from a bindable sequence of Inline objects. The FormatText
' dependency property's change callback passes each new value to the write-only CLR setter, which
' replaces the block's Inlines.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

Namespace Wpf
  Public Class FormatTextBlock
    Inherits TextBlock

#Region "Dependency Properties"

    Public Shared ReadOnly FormatTextProperty As DependencyProperty = DependencyProperty.Register("FormatText", GetType(IEnumerable(Of Inline)), GetType(FormatTextBlock), New PropertyMetadata(AddressOf FormatTextDependencyPropertyChanged))

#End Region

#Region "FormatText"

    ''' <summary>
    ''' Bindings work through the dependency property rather than this wrapper, so the property can
    ''' stay write-only.
    ''' </summary>
    Public WriteOnly Property FormatText As IEnumerable(Of Inline)
      <DebuggerStepThrough()>
      Set(Value As IEnumerable(Of Inline))
        ' Clearing first makes each assignment replace the existing inlines instead of appending
        ' to them; Nothing leaves the block empty.
        Me.Inlines.Clear()
        ' An Inline can have only one parent, so the same instances cannot feed two blocks at
        ' once.
        If Value IsNot Nothing Then Me.Inlines.AddRange(Value)
      End Set
    End Property

    <DebuggerStepThrough()>
    Private Shared Sub FormatTextDependencyPropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
      If Not (TypeOf sender Is FormatTextBlock) Then Return
      DirectCast(sender, FormatTextBlock).FormatText = DirectCast(e.NewValue, IEnumerable(Of Inline))
    End Sub

#End Region

  End Class

End Namespace
