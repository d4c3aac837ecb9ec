' Exception for an object that is not valid as a tooltip. Its message names the object's full type
' name and points to ToolTip, and InvalidObject keeps the offending instance for inspection.
Imports System.Windows.Controls

Namespace Wpf
  Public Class InvalidToolTipException
    Inherits Exception

#Region "Fields"

    Private _InvalidObject As Object

#End Region

#Region "Properties"

    Public ReadOnly Property InvalidObject As Object
      <DebuggerStepThrough()>
      Get
        Return (Me._InvalidObject)
      End Get
    End Property

#End Region

#Region "Constructor"

    <DebuggerStepThrough()>
    Public Sub New(NewInvalidObject As Object)
      ' NewInvalidObject must not be Nothing, because calling GetType on it throws before the base
      ' constructor runs.
      MyBase.New("Ein Objekt des Typs " & NewInvalidObject.GetType().FullName & " ist als ToolTip ungültig. Verwenden Sie " & GetType(ToolTip).FullName)
      Me._InvalidObject = NewInvalidObject
    End Sub

#End Region

  End Class
End Namespace
