Imports System.ComponentModel
Imports DrateVo.Wpf

Public Class MvvmTests

    ''' <summary>
    ''' A model with two notifying properties, and a way to raise a change with no property name.
    ''' </summary>
    Private Class Person
        Inherits NotifyPropertyChanged

        Private _Name, _Town As String

        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                ' The field is passed by reference, so the setter stores the value and raises
                ' events only when the value differs.
                ExtendedChangeIfDifferent(_Name, value, "Name")
            End Set
        End Property

        Public Property Town As String
            Get
                Return _Town
            End Get
            Set(value As String)
                ExtendedChangeIfDifferent(_Town, value, "Town")
            End Set
        End Property

        Public Sub Refresh()
            OnPropertyChanged(CStr(Nothing))
        End Sub
    End Class

    Private Class PersonViewModel
        Inherits ViewModelBase

        Public ReadOnly Model As New Person
        Public ReadOnly Watched As New List(Of String)
        Private _First, _Last As String

        Public Sub New()
            ' Save can run only once First is set. The CommandDependency on First makes it raise
            ' CanExecuteChanged when First changes.
            Save = New DelegateCommand(Sub() Return, Function() _First IsNot Nothing)
            ' Title changes whenever the external model's Name or Town changes.
            AddExternalPropertyDependency("Title", Model, "Name", "Town")
            ' Watched records the names reaching this handler. Only Town is listened to, so Name
            ' changes are not recorded.
            AddExternalPropertyChangedHandler(Model, {"Town"}, Sub(s, e) Watched.Add(e.PropertyName))
        End Sub

        Public Property First As String
            Get
                Return _First
            End Get
            Set(value As String)
                ExtendedChangeIfDifferent(_First, value, "First")
            End Set
        End Property

        Public Property Last As String
            Get
                Return _Last
            End Get
            Set(value As String)
                ExtendedChangeIfDifferent(_Last, value, "Last")
            End Set
        End Property

        ''' <summary>
        ''' First or Last changes FullName, and the FullName change in turn reaches Greeting.
        ''' </summary>
        <Dependency("First", "Last")>
        Public ReadOnly Property FullName As String
            Get
                Return _First & " " & _Last
            End Get
        End Property

        <Dependency("FullName")>
        Public ReadOnly Property Greeting As String
            Get
                Return "Hello " & FullName
            End Get
        End Property

        <CommandDependency("First")>
        Public ReadOnly Property Save As DelegateCommand

        Public ReadOnly Property Title As String
            Get
                Return Model.Name & " of " & Model.Town
            End Get
        End Property

        ''' <summary>
        ''' Watch and Follow let the checks call the protected registration methods with arbitrary
        ''' names.
        ''' </summary>
        Public Sub Watch(Source As INotifyPropertyChanged, ParamArray Names As String())
            AddExternalPropertyChangedHandler(Source, Names, Sub(s, e) Return)
        End Sub

        Public Sub Follow(Name As String, Source As INotifyPropertyChanged, ParamArray Names As String())
            AddExternalPropertyDependency(Name, Source, Names)
        End Sub
    End Class

    ''' <summary>
    ''' Depends on a property that does not exist, so construction throws.
    ''' </summary>
    Private Class MissingDependency
        Inherits ViewModelBase

        <Dependency("Missing")>
        Public ReadOnly Property Shown As String
    End Class

    ''' <summary>
    ''' CommandDependency sits on a String property, not a command, so construction throws.
    ''' </summary>
    Private Class CommandOnText
        Inherits ViewModelBase

        Public Property Name As String

        <CommandDependency("Name")>
        Public ReadOnly Property Text As String
    End Class

    <Fact>
    Public Sub ChangesCascadeToDependentPropertiesAndCommands()
        Dim VM As New PersonViewModel
        Dim Names As New List(Of String)
        Dim Extended As New List(Of ExtendedPropertyChangedEventArgs)
        Dim CanExecuteChanges = 0
        AddHandler VM.PropertyChanged, Sub(s, e) Names.Add(e.PropertyName)
        AddHandler VM.ExtendedPropertyChanged, Sub(s, e) Extended.Add(e)
        AddHandler VM.Save.CanExecuteChanged, Sub(s, e) CanExecuteChanges += 1
        Assert.False(VM.Save.CanExecute(Nothing))

        ' The second assignment repeats the value and raises nothing. The names therefore come
        ' only from the first: First, then FullName, then Greeting through the chain.
        VM.First = "Ada"
        VM.First = "Ada"
        Assert.Equal({"First", "FullName", "Greeting"}, Names)
        Assert.Equal({Nothing, "Ada"}, {Extended(0).OldValue, Extended(0).NewValue})
        ' Only the directly changed property carries its values. The cascaded FullName change has
        ' no NewValue.
        Assert.Null(Extended(1).NewValue)
        Assert.Equal(1, CanExecuteChanges)
        Assert.True(VM.Save.CanExecute(Nothing))

        Names.Clear()
        VM.Model.Name = "Lovelace"
        VM.Model.Town = "London"
        ' Each model change raises Title once. Refresh's nameless change raises it a third time.
        Assert.Equal({"Title", "Title"}, Names)
        Assert.Equal({"Town"}, VM.Watched)
        VM.Model.Refresh()
        Assert.Equal({"Title", "Title", "Title"}, Names)
    End Sub

    <Fact>
    Public Sub SwitchingRecursionOffStopsTheCascade()
        Dim VM As New PersonViewModel
        Dim Names As New List(Of String)
        AddHandler VM.PropertyChanged, Sub(s, e) Names.Add(e.PropertyName)
        ' Toggling the flag raises its own name each time. While it is off, Last raises only Last,
        ' and the model change raises no Title. Once it is on, Last cascades to FullName and
        ' Greeting again.
        VM.EnableRecursiveOnPropertyChanged = False
        VM.Last = "Byron"
        VM.Model.Name = "Lovelace"
        VM.EnableRecursiveOnPropertyChanged = True
        VM.Last = "King"
        Assert.Equal({"EnableRecursiveOnPropertyChanged", "Last", "EnableRecursiveOnPropertyChanged", "Last", "FullName", "Greeting"}, Names)
    End Sub

    <Fact>
    Public Sub DependenciesOnMissingPropertiesAreRefused()
        Dim VM As New PersonViewModel
        ' PersonViewModel's own dependencies are valid, so only the faulty classes and calls below
        ' throw.
        Assert.Throws(Of InvalidDependencyException)(Function() New MissingDependency)
        Assert.Throws(Of InvalidDependencyException)(Function() New CommandOnText)
        ' The target name and each source property name are checked. An unknown name throws
        ' InvalidDependencyException, an empty name throws ArgumentException, and a missing source
        ' throws ArgumentNullException.
        Assert.Throws(Of InvalidDependencyException)(Sub() VM.Follow("Nope", VM.Model, "Name"))
        Assert.Throws(Of InvalidDependencyException)(Sub() VM.Follow("Title", VM.Model, "Age"))
        Assert.Throws(Of InvalidDependencyException)(Sub() VM.Watch(VM.Model, "Age"))
        Assert.Throws(Of ArgumentException)(Sub() VM.Watch(VM.Model, ""))
        Assert.Throws(Of ArgumentNullException)(Sub() VM.Follow("Title", Nothing, "Name"))
    End Sub

    <Fact>
    Public Sub DelegateCommandRunsItsTargetWhenAllowed()
        Dim Received As Object = Nothing
        ' The parameter given to CanExecute and Execute is passed on to both delegates.
        Dim WithCallback As New DelegateCommand(Sub(p) Received = p, Function(p) p IsNot Nothing)
        Assert.False(WithCallback.CanExecute(Nothing))
        Assert.True(WithCallback.CanExecute(1))
        WithCallback.Execute(2)
        Assert.Equal(2, Received)

        Dim Runs = 0, Changes = 0
        ' The Boolean form starts disabled. Setting IsEnabled to the same value twice raises
        ' CanExecuteChanged only once.
        Dim WithFlag As New DelegateCommand(Sub() Runs += 1, False)
        AddHandler WithFlag.CanExecuteChanged, Sub(s, e) Changes += 1
        Assert.False(WithFlag.CanExecute(Nothing))
        WithFlag.IsEnabled = True
        WithFlag.IsEnabled = True
        Assert.True(WithFlag.CanExecute(Nothing))
        Assert.Equal(1, Changes)
        WithFlag.Execute(Nothing)
        Assert.Equal(1, Runs)

        ' A command built without a target refuses to execute.
        Assert.Throws(Of InvalidOperationException)(Sub() Call New DelegateCommand().Execute(Nothing))
    End Sub

End Class
