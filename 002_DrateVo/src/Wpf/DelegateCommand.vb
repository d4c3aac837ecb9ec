Imports System.Windows.Input

Namespace Wpf
  ''' <summary>
  ''' ICommand backed by delegates. Either a fixed IsEnabled flag or a callback decides CanExecute.
  ''' A callback, when given, always takes precedence over the flag.
  ''' </summary>
  Public Class DelegateCommand
    Implements ICommand

#Region "ICommand"

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    ''' <summary>
    ''' Public so owners can make bound controls query CanExecute again after their state changes,
    ''' which matters most when a callback is used.
    ''' </summary>
    Public Sub OnCanExecuteChanged()
      RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "Properties"

    Private _IsEnabled As Boolean = True
    Public Property IsEnabled As Boolean
      Get
        Return (Me._IsEnabled)
      End Get
      Set(value As Boolean)
        ' CanExecuteChanged is raised only on a real change. When a callback was given, CanExecute
        ' never reads this flag.
        If (Me._IsEnabled <> value) Then
          Me._IsEnabled = value
          Me.OnCanExecuteChanged()
        End If
      End Set
    End Property

#End Region

#Region "Helpers"

    ''' <summary>
    ''' HasExecuteParameter selects which of the two targets Execute calls. Only the Action(Of
    ''' Object) constructors set it.
    ''' </summary>
    Private HasExecuteParameter As Boolean = False

    Private TargetWithParameter As Action(Of Object)
    Private TargetWithoutParameter As Action

    ''' <summary>
    ''' HasEnabledParameter is read only when HasEnabledCallback is True.
    ''' </summary>
    Private HasEnabledCallback As Boolean = False
    Private HasEnabledParameter As Boolean

    Private IsEnabledCallbackWithParameter As Func(Of Object, Boolean)
    Private IsEnabledCallbackWithoutParameter As Func(Of Boolean)

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DelegateCommand" /> class.
    ''' </summary>
    ''' <remarks>
    ''' Verwenden Sie diesen Kostruktor, wenn Sie später <see cref="Execute(Object)" /> überschreiben
    ''' wollen.
    ''' </remarks>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DelegateCommand" /> class.
    ''' </summary>
    ''' <param name="NewTarget">Der Callback, der für diesen Command ausgeführt werden soll.</param>
    Public Sub New(NewTarget As Action(Of Object))
      Me.HasExecuteParameter = True
      Me.TargetWithParameter = NewTarget
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DelegateCommand" /> class.
    ''' </summary>
    ''' <param name="NewTarget">Der Callback, der für diesen Command ausgeführt werden soll.</param>
    Public Sub New(NewTarget As Action)
      Me.TargetWithoutParameter = NewTarget
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DelegateCommand" /> class.
    ''' </summary>
    ''' <param name="NewTarget">Der Callback, der für diesen Command ausgeführt werden soll.</param>
    ''' <param name="NewIsEnabled">Gibt an, ob dieser Command ausführbar ist.</param>
    Public Sub New(NewTarget As Action(Of Object), NewIsEnabled As Boolean)
      Me.HasExecuteParameter = True
      Me.TargetWithParameter = NewTarget
      Me._IsEnabled = NewIsEnabled
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DelegateCommand" /> class.
    ''' </summary>
    ''' <param name="NewTarget">Der Callback, der für diesen Command ausgeführt werden soll.</param>
    ''' <param name="NewIsEnabled">Gibt an, ob dieser Command ausführbar ist.</param>
    Public Sub New(NewTarget As Action, NewIsEnabled As Boolean)
      Me.TargetWithoutParameter = NewTarget
      Me._IsEnabled = NewIsEnabled
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DelegateCommand" /> class.
    ''' </summary>
    ''' <param name="NewTarget">The current target.</param>
    ''' <param name="NewIsEnabledCallback">The current is enabled callback.</param>
    Public Sub New(NewTarget As Action(Of Object), NewIsEnabledCallback As Func(Of Boolean))
      Me.HasExecuteParameter = True
      Me.TargetWithParameter = NewTarget
      Me.HasEnabledCallback = True
      Me.HasEnabledParameter = False
      Me.IsEnabledCallbackWithoutParameter = NewIsEnabledCallback
      ' The callback runs once during construction to seed _IsEnabled, so it must already work at
      ' that point.
      Me._IsEnabled = Me.IsEnabledCallbackWithoutParameter()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DelegateCommand" /> class.
    ''' </summary>
    ''' <param name="NewTarget">The current target.</param>
    ''' <param name="NewIsEnabledCallback">The current is enabled callback.</param>
    ''' <seealso cref="DelegateCommand" />
    Public Sub New(NewTarget As Action, NewIsEnabledCallback As Func(Of Boolean))
      Me.TargetWithoutParameter = NewTarget
      Me.HasEnabledCallback = True
      Me.HasEnabledParameter = False
      Me.IsEnabledCallbackWithoutParameter = NewIsEnabledCallback
      Me._IsEnabled = Me.IsEnabledCallbackWithoutParameter()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DelegateCommand" /> class.
    ''' </summary>
    ''' <param name="NewTarget">The current target.</param>
    ''' <param name="NewIsEnabledCallback">The current is enabled callback.</param>
    ''' <seealso cref="DelegateCommand" />
    Public Sub New(NewTarget As Action(Of Object), NewIsEnabledCallback As Func(Of Object, Boolean))
      Me.HasExecuteParameter = True
      Me.TargetWithParameter = NewTarget
      Me.HasEnabledCallback = True
      Me.HasEnabledParameter = True
      Me.IsEnabledCallbackWithParameter = NewIsEnabledCallback
      ' No command parameter exists yet, so the callback is seeded with Nothing and must accept
      ' it.
      Me._IsEnabled = Me.IsEnabledCallbackWithParameter(Nothing)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DelegateCommand" /> class.
    ''' </summary>
    ''' <param name="NewTarget">The new target.</param>
    ''' <param name="NewIsEnabledCallback">The current is enabled callback.</param>
    ''' <seealso cref="DelegateCommand" />
    Public Sub New(NewTarget As Action, NewIsEnabledCallback As Func(Of Object, Boolean))
      Me.TargetWithoutParameter = NewTarget
      Me.HasEnabledCallback = True
      Me.HasEnabledParameter = True
      Me.IsEnabledCallbackWithParameter = NewIsEnabledCallback
      Me._IsEnabled = Me.IsEnabledCallbackWithParameter(Nothing)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Defines the method that determines whether the command can execute in its current state.
    ''' </summary>
    ''' <returns>true if this command can be executed; otherwise, false.</returns>
    ''' <param name="Parameter">Data used by the command.  If the command does not require data to be
    ''' passed, this object can be set to a null reference.</param>
    Public Overridable Function CanExecute(Parameter As Object) As Boolean Implements ICommand.CanExecute
      ' A callback is evaluated on every call. _IsEnabled is only the fallback when no callback
      ' was given.
      If (Me.HasEnabledCallback) Then
        If (Me.HasEnabledParameter) Then
          Return (Me.IsEnabledCallbackWithParameter(Parameter))
        Else
          Return (Me.IsEnabledCallbackWithoutParameter())
        End If
      Else
        Return (Me._IsEnabled)
      End If
    End Function

    ''' <summary>
    ''' Defines the method to be called when the command is invoked.
    ''' </summary>
    ''' <param name="Parameter">Data used by the command.  If the command does not require data to be
    ''' passed, this object can be set to a null reference.</param>
    Public Overridable Sub Execute(Parameter As Object) Implements ICommand.Execute
      ' The parameterless constructor leaves both targets Nothing and HasExecuteParameter False,
      ' so Execute throws here unless a subclass overrides it.
      If (Me.HasExecuteParameter) Then
        If (TargetWithParameter Is Nothing) Then
          Throw New InvalidOperationException("Die Execute-Methode muss überschrieben werden, wenn kein Callback angegeben wurde.")
        End If
        Me.TargetWithParameter(Parameter)
      Else
        If (TargetWithoutParameter Is Nothing) Then
          Throw New InvalidOperationException("Die Execute-Methode muss überschrieben werden, wenn kein Callback angegeben wurde.")
        End If
        Me.TargetWithoutParameter()
      End If
    End Sub

#End Region

  End Class
End Namespace
