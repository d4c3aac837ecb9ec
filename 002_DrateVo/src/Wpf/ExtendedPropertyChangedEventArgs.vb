' Property-change event arguments that carry the previous and new values along with the property
' name, so handlers can compare them without keeping their own state. Both values are fixed in the
' constructor and are read-only afterwards.
Imports System.ComponentModel

Namespace Wpf
  Public Class ExtendedPropertyChangedEventArgs
    Inherits PropertyChangedEventArgs

#Region "Fields"

    Private _OldValue As Object
    Private _NewValue As Object

#End Region

#Region "Properties"

    Public ReadOnly Property OldValue As Object
      Get
        Return (Me._OldValue)
      End Get
    End Property

    Public ReadOnly Property NewValue As Object
      Get
        Return (Me._NewValue)
      End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(NewPropertyName As String, NewOldValue As Object, NewNewValue As Object)
      MyBase.New(NewPropertyName)
      Me._OldValue = NewOldValue
      Me._NewValue = NewNewValue
    End Sub

#End Region

  End Class
End Namespace
