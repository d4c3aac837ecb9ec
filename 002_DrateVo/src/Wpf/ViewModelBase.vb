Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows
Imports DrateVo.Extensions

Namespace Wpf

    ''' <summary>
    ''' A base class for a workpiece view model providing a default implementation of <see cref="INotifyPropertyChanged"/>, with some advanced <see cref="OnPropertyChanged"/> methods which checks properties and tries to inform other properties about this change so they can update it step by step.
    ''' </summary>
    <DebuggerNonUserCode>
    Public MustInherit Class ViewModelBase : Inherits NotifyPropertyChanged

        ''' <summary>
        ''' Returns or sets a value which determines if <see cref="OnPropertyChanged"/> should be extended with dependency analyze.
        ''' </summary>
        ''' <value>A boolean value.</value>
        ''' <returns>The value of the corresponding field, default: <see langword="True"/>.</returns>
        ''' <remarks>Use this field to temporary disable recursive OnPropertyChanged. For Example in a BeginChanging/EndChanging call block to evaluate the dependencies only at EndChanging.</remarks>
        Public Property EnableRecursiveOnPropertyChanged As Boolean
            <DebuggerStepThrough>
            Get
                Return _EnableRecursiveOnPropertyChanged
            End Get
            <DebuggerStepThrough>
            Set(NewValue As Boolean)
                ' The checks below read the field rather than NewValue, so they rely on
                ' ChangeIfDifferent having stored the new value. Nothing here runs when the value
                ' is unchanged.
                If ChangeIfDifferent(_EnableRecursiveOnPropertyChanged, NewValue) Then

                    ' Vor dem Aktivieren immer Neu laden der Abhängigkeiten
                    If _EnableRecursiveOnPropertyChanged AndAlso Not DependenciesAreValid Then
                        ' Dependencies are scanned lazily, only when switching to True while not
                        ' yet valid. After one successful scan they are reused.
                        LoadDependencies()
                        _EnableRecursiveOnPropertyChanged = True
                    End If

                    ' This is raised after the scan, so when the flag is now True this name is
                    ' also looked up in the freshly loaded Dependencies.
                    OnPropertyChanged("EnableRecursiveOnPropertyChanged")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Must start False: the constructors assign True through the property, and only a real
        ''' change from False makes the constructor call LoadDependencies.
        ''' </summary>
        Private _EnableRecursiveOnPropertyChanged As Boolean = False

        ''' <summary>
        ''' Determines if the dependencies were loaded successfully by <see cref="LoadDependencies"/>.
        ''' </summary>
        Private DependenciesAreValid As Boolean = False

        ''' <summary>
        ''' Store of all properties which are marked with <see cref="DependencyAttribute"/>, added by <see cref="LoadDependencies"/>.
        ''' </summary>
        Private Dependencies As New Dictionary(Of String, List(Of PropertyDependency))

        ''' <summary>
        ''' Additional property dependencies from other <see cref="INotifyPropertyChanged"/> classes like base view-models or model. Only the first key depends with <see cref="INotifyPropertyChanged.PropertyChanged"/> which invokes for that key the inner dictionary.Values.
        ''' </summary>
        Private ExternalDependencies As New Dictionary(Of Object, Dictionary(Of String, List(Of PropertyDependency)))

        ''' <summary>
        ''' Creates an new instance of the ViewModelBase.
        ''' </summary>
        ''' <remarks>EnableRecursiveOnPropertyChanged set to true.</remarks>
        <DebuggerStepThrough>
        Public Sub New()
            ' Recursive notification is on by default, so construction scans the dependencies at
            ' once.
            Me.New(True)
        End Sub

        ''' <summary>
        ''' Creates an new instance of the ViewModelBase.
        ''' </summary>
        ''' <param name="NewEnableRecursiveOnPropertyChanged">Determines if <see cref="EnableRecursiveOnPropertyChanged"/>.</param>
        <DebuggerStepThrough>
        Public Sub New(NewEnableRecursiveOnPropertyChanged As Boolean)
            ' Goes through the property so that LoadDependencies runs. This executes inside the
            ' base constructor, where Me.GetType is already the derived type but derived field
            ' initializers have not run yet. The scan only reads type metadata, and an invalid
            ' dependency declaration throws from the constructor.
            Me.EnableRecursiveOnPropertyChanged = NewEnableRecursiveOnPropertyChanged
        End Sub

        ''' <summary>
        ''' Analyzes all properties and finds out which PropertyChanged events should be raised after having changed.
        ''' </summary>
        Private Sub LoadDependencies()

            ' Cleared first so that an exception thrown during the scan leaves
            ' DependenciesAreValid False, and the next switch to True scans again.
            DependenciesAreValid = False
            Dependencies.Clear()

            ' Only public instance properties can declare dependencies. The names they depend on
            ' may also be non-public, because GetPropertyInfo searches NonPublic too.
            For Each Prop In Me.GetType.GetProperties(BindingFlags.Instance Or BindingFlags.Public)

                ' True also returns attributes declared on base definitions of overridden
                ' properties.
                For Each Attr In Prop.GetCustomAttributes(True)
                    If TypeOf (Attr) Is DependencyAttribute Then
                        Dim Command As Boolean = TypeOf (Attr) Is CommandDependencyAttribute
                        If Command Then
                            ' The command is later read with GetValue(Me, Nothing), which supplies
                            ' no index arguments.
                            If Prop.GetIndexParameters.Length <> 0 Then
                                Throw New InvalidDependencyException("CommandDependency-Attribute können nur auf Properties angewendet werden, die keine Index-Parameter besitzen.")
                            End If
                            ' OnPropertyChanged casts the value to DelegateCommand;
                            ' IsAssignableFrom also admits derived command types.
                            If Not GetType(DelegateCommand).IsAssignableFrom(Prop.PropertyType) Then
                                Throw New InvalidDependencyException("CommandDependency-Attribute können nur auf Properties vom Typ DelegateCommand angewendet werden.")
                            End If
                        End If

                        Dim DepAttr As DependencyAttribute = CType(Attr, DependencyAttribute)
                        ' Maps each source name to its dependents. Example: FullName with
                        ' DependsOn {"First", "Last"} gives Dependencies("First") = [FullName] and
                        ' Dependencies("Last") = [FullName]. A name listed twice adds two entries
                        ' and is notified twice.
                        For Each DependsName In DepAttr.DependsOn
                            ' Auf richtigkeit prüfen
                            GetPropertyInfo(Me, DependsName, Prop.Name)
                            ' Eintragen
                            Dependencies.GetOrNew(DependsName).Add(New PropertyDependency(Prop.Name, Command, False, Nothing, Prop))
                        Next
                    End If
                Next
            Next

            ' Rekursiv prüfen auf Rekursion

            Dim Roots As New List(Of DependencyTreeNode)

            ' Definition von AddDependency
            Dim AddDependency As Action(Of DependencyTreeNode, Stack(Of String), DependencyTreeNode, PropertyInfo) = _
                Sub(ByVal MainNode As DependencyTreeNode, ByVal CurrentPath As Stack(Of String), ByVal Node As DependencyTreeNode, ByVal Prop As PropertyInfo)

                    ' Neues Blatt auf Stapel
                    CurrentPath.Push(Prop.Name)

                    ' Auf dem Stack kann der Name des Knotens nie vorkommen !
                    If CurrentPath.Skip(1).Contains(Prop.Name) Then
                        ' Reversing the stack lists the path from the root property in push order.
                        Throw New RecursionException(MainNode.Name, Prop.Name, CurrentPath.Reverse)
                    End If

                    ' Neuer Knoten
                    Dim SubNode As New DependencyTreeNode(Prop.Name)
                    Node.SubDependencies.Add(SubNode)
                    ' Every property that depends on this one is walked on along the same path.
                    If Dependencies.ContainsKey(Prop.Name) Then
                        For Each Dep In Dependencies(Prop.Name)
                            AddDependency(MainNode, CurrentPath, SubNode, Dep.PropertyInfo)
                        Next
                    End If

                    ' Letztes Blatt wieder entfernen
                    CurrentPath.Pop()
                End Sub

            ' Für alle Knoten den Teilbaum prüfen und aufbauen
            For Each Prop In Me.GetType.GetProperties(BindingFlags.Instance Or BindingFlags.Public)

                ' Neuen Hauptknoten hinzufügen
                Dim Node As New DependencyTreeNode(Prop.Name)
                ' Neuer Blattstapel
                Dim CurrentPath As New Stack(Of String)
                AddDependency(Node, CurrentPath, Node, Prop)
                ' Knoten dem Baum hinzufügen
                Roots.Add(Node)
            Next

            ' Set only after the whole scan has succeeded.
            DependenciesAreValid = True
        End Sub

        ''' <summary>
        ''' Root of the dependency analyze part. Always only first level dependencies are stored. Subdependencies will be loaded on the fly if needed by <see cref="OnPropertyChanged(String)"/>.
        ''' </summary>
        Private Structure PropertyDependency
            ''' <summary>
            ''' The name of the observed property.
            ''' </summary>
            Public Name As String

            ''' <summary>
            ''' Determines if the observed object is a <see cref="DelegateCommand"/> which requires updating its Cancommand-state. So the instance will invoke <see cref="DelegateCommand.OnCanExecuteChanged"/> instead of <see cref="OnPropertyChanged"/>.
            ''' </summary>
            Public IsCommand As Boolean

            ''' <summary>
            ''' Determines if <see cref="ExternalSource"/> is set.
            ''' </summary>
            Public IsExternal As Boolean

            ''' <summary>
            ''' Associated <see cref="INotifyPropertyChanged"/> object which is watched by <see cref="ExternalPropertyChanged"/>.
            ''' </summary>
            Public ExternalSource As INotifyPropertyChanged

            ''' <summary>
            ''' Reflection property info of the observed property
            ''' </summary>
            Public PropertyInfo As PropertyInfo

            ''' <summary>
            ''' Name is the property that gets notified, and PropertyInfo belongs to that same
            ''' property. Entries from LoadDependencies have no ExternalSource. External entries
            ''' always have one and are never commands. Being a structure, entries are copied when
            ''' enumerated.
            ''' </summary>
            <DebuggerStepThrough>
            Public Sub New(NewName As String, NewIsCommand As Boolean, NewIsExternal As Boolean, NewExternalSource As INotifyPropertyChanged, NewPropertyInfo As PropertyInfo)
                Me.Name = NewName
                Me.IsCommand = NewIsCommand
                Me.IsExternal = NewIsExternal
                Me.ExternalSource = NewExternalSource
                Me.PropertyInfo = NewPropertyInfo
            End Sub
        End Structure

        ''' <summary>
        ''' A class for dependency analyze.
        ''' </summary>
        Private Class DependencyTreeNode

            ''' <summary>
            ''' Name of the property.
            ''' </summary>
            Public Name As String

            ''' <summary>
            ''' Subproperties which will be invoked by <see cref="Name"/>. May has several sublevels.
            ''' </summary>
            Public SubDependencies As New List(Of DependencyTreeNode)

            ''' <summary>
            ''' Creates a new instance of the <see cref="DependencyTreeNode"/>-class.
            ''' </summary>
            ''' <param name="NewName">Name of the property.</param>
            <DebuggerStepThrough>
            Public Sub New(NewName As String)
                Me.Name = NewName
            End Sub

            ''' <summary>
            ''' Returns if <see cref="SubDependencies"/> contains a name.
            ''' </summary>
            ''' <param name="ToFindName">Name to detect</param>
            <DebuggerStepThrough>
            Public Function Contains(ToFindName As String) As Boolean
                ' Depth-first search of the whole subtree, excluding this node itself. An empty
                ' SubDependencies yields False.
                For Each Node In SubDependencies
                    If Node.IsOrContains(ToFindName) Then Return True
                Next
                Return False
            End Function

            ''' <summary>
            ''' Returns if <paramref name="ToFindName"/> is or contains in <see cref="SubDependencies"/>.
            ''' </summary>
            ''' <param name="ToFindName">Name to detect</param>
            <DebuggerStepThrough>
            Public Function IsOrContains(ToFindName As String) As Boolean
                'wenn gleich name dann true
                If ToFindName = Name Then Return True

                ' wenn nicht enthalten false
                ' wenn in dependstoinfo (rekursiv ?) true
                Return (Contains(ToFindName))
            End Function
        End Class

        ''' <summary>
        ''' Provides a transparent way to watch for external (indirect) <see cref="ViewModelBase"/>-dependencies by updating and invoke <see cref="OnPropertyChanged(String)"/> events of <see cref="ViewModelBase.ExternalDependencies"/> when an other <see cref="INotifyPropertyChanged"/> raises the <see cref="INotifyPropertyChanged.PropertyChanged"/> event.
        ''' </summary>
        ''' <param name="ViewModelPropertyName">Name of the <see cref="ViewModelBase"/>-Property which represents a view value of different view-models/models you want to observe.</param>
        ''' <param name="Source"><see cref="INotifyPropertyChanged"/>-object which can be a view-model, a model or any class in which the ViewModelProperty depends on.</param>
        ''' <param name="DependsOn">Collection of property names in the other source which depends this property.</param>
        ''' <exception cref="Wpf.InvalidDependencyException">Property not found in current object or source object. Source keys has not a valid property name.</exception>
        Protected Sub AddExternalPropertyDependency(ViewModelPropertyName As String, Source As INotifyPropertyChanged, ParamArray DependsOn() As String)
            ' An empty name is rejected too, reported as ArgumentNullException.
            If String.IsNullOrEmpty(ViewModelPropertyName) Then Throw New ArgumentNullException("ViewModelPropertyName")
            If Source Is Nothing Then Throw New ArgumentNullException("Source")
            If DependsOn Is Nothing Then Throw New ArgumentNullException("DependsOn")
            ' Every entry is checked before anything is registered, so a null entry leaves no
            ' handler attached.
            For Each ToDet In DependsOn
                If ToDet Is Nothing Then Throw New ArgumentException("Ein Element von DependsOn ist null", "DependsOn")
            Next

            ' Check viewmodelproperty
            Dim VMP = GetPropertyInfo(Me, ViewModelPropertyName, $"Externe Abhängigkeit von '{Source.GetType.FullName}' {{{String.Join(", ", DependsOn)}}}")

            ' Example: ("Title", model, "Name") stores ExternalDependencies(model)("Name") =
            ' [Title]. When model raises "Name", ExternalPropertyChanged calls
            ' OnPropertyChanged("Title").
            For Each DependName In DependsOn
                ' Check externalproperty
                GetPropertyInfo(Source, DependName, ViewModelPropertyName)
                ' Add PropertyChanged event, once per source, so each change is passed on once
                If Not ExternalDependencies.ContainsKey(Source) Then AddHandler Source.PropertyChanged, AddressOf ExternalPropertyChanged
                ' Add or get source store
                Dim VM_ExternalDependencies = ExternalDependencies.GetOrNew(Source)
                ' Add or get list of dependencies of the same source
                Dim ModelDependencies = VM_ExternalDependencies.GetOrNew(DependName)
                ' Add dependency
                ModelDependencies.Add(New PropertyDependency(ViewModelPropertyName, False, True, Source, VMP))
            Next
        End Sub

        ''' <summary>
        ''' Watch for changes after having overlayed all events which are not required.
        ''' </summary>
        ''' <param name="Source">Object which is <see cref="INotifyPropertyChanged"/></param>
        ''' <param name="DependsOn">All properties which needs to be watched.</param>
        ''' <param name="Handler">Need for right disposing.</param>
        Protected Sub AddExternalPropertyChangedHandler(Source As INotifyPropertyChanged, DependsOn() As String, Handler As PropertyChangedEventHandler)
            If Source Is Nothing Then Throw New ArgumentNullException("Source")
            If DependsOn Is Nothing Then Throw New ArgumentNullException("DependsOn")
            ' Unlike AddExternalPropertyDependency, empty names are rejected here as well.
            For Each ToDet In DependsOn
                If String.IsNullOrEmpty(ToDet) Then Throw New ArgumentException("Ein Element von DependsOn ist null", "DependsOn")
            Next

            ' All names are validated before subscribing, so an invalid one throws with no handler
            ' attached. Nothing is passed as extra info, so the message names only the type and
            ' the property.
            For Each DependName In DependsOn
                ' Check externalproperty
                GetPropertyInfo(Source, DependName, Nothing)
            Next

            ' Add PropertyChanged event
            AddHandler Source.PropertyChanged, Sub(sender As Object, e As PropertyChangedEventArgs)
                                                   ' The array is captured by reference. The comparison
                                                   ' is case-sensitive, and a Nothing or empty
                                                   ' PropertyName never matches. This filter runs
                                                   ' regardless of EnableRecursiveOnPropertyChanged.
                                                   If DependsOn.Contains(e.PropertyName) Then
                                                       Handler(sender, e)
                                                   End If
                                               End Sub

        End Sub

        ''' <summary>
        ''' Invokes <see cref="INotifyPropertyChanged.PropertyChanged"/> for the view-models property which depends on the changed external property-value by calling <see cref="OnPropertyChanged(String)"/>.
        ''' </summary>
        ''' <param name="sender">Must be an <see cref="INotifyPropertyChanged"/> object.</param>
        ''' <param name="e">Name of the external property value.</param>
        Private Sub ExternalPropertyChanged(sender As Object, e As PropertyChangedEventArgs)

            ' Sonst immer auslösen
            If Not _EnableRecursiveOnPropertyChanged Then Return

            ' Sofort prüfen ob anderes OPC nötig
            Dim Store As Dictionary(Of String, List(Of PropertyDependency)) = Nothing
            ' Senders are matched through the source object's own equality. An unregistered sender
            ' is ignored.
            If Not ExternalDependencies.TryGetValue(sender, Store) Then Return
            Dim PropDep As List(Of PropertyDependency) = Nothing
            ' Only names registered for this source continue, and Nothing, which announces all of
            ' them. Each dependent then goes through OnPropertyChanged, so its own dependents
            ' follow as well.
            If e.PropertyName Is Nothing Then
                PropDep = Store.Values.SelectMany(Function(i) i).Distinct.ToList
            ElseIf Not Store.TryGetValue(e.PropertyName, PropDep) Then
                Return
            End If

            ' All listeners will be notified
            For Each Dep In PropDep
                ' Die Änderung wird an die abhängige Property weitergegeben
                OnPropertyChanged(Dep.Name)
            Next
        End Sub

        ''' <summary>
        ''' Returns a <see cref="PropertyInfo"/> from a given <paramref name="Container"/>. If no property with the given <paramref name="PropertyName"/> exists it will throw an exception.
        ''' </summary>
        ''' <param name="Container">The object in which the property should be exist on.</param>
        ''' <param name="PropertyName">The name of the property to find.</param>
        ''' <param name="AdditionalInfo">Additional text lines in the exception.</param>
        Private Function GetPropertyInfo(Container As Object, PropertyName As String, AdditionalInfo As String) As PropertyInfo
            ' NonPublic lets private properties satisfy the check. Type.GetProperty throws
            ' AmbiguousMatchException when several properties share the name, for example
            ' overloaded Item indexers.
            Dim InfoProp = Container.GetType.GetProperty(PropertyName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
            If InfoProp Is Nothing Then
                ' With AdditionalInfo Nothing, the message ends after the property name.
                Throw New InvalidDependencyException("Im Objekt des Typs '" & Container.GetType.FullName & "' wurde keine Property mit dem Namen '" & PropertyName & "' gefunden." & If(AdditionalInfo Is Nothing, "", " Zusätzliche Informationen: " & AdditionalInfo))
            End If
            Return InfoProp
        End Function

        ''' <summary>
        ''' Analyses and invokes OnPropertyChanged/OnCanExecuteChanged events for dependent properties if currently <see cref="EnableRecursiveOnPropertyChanged"/> is True.
        ''' </summary>
        ''' <param name="PropertyName">Name of the changed property</param>
        <DebuggerStepThrough()>
        Protected Overrides Sub OnPropertyChanged(PropertyName As String)
            ' The base event is raised first, so listeners see a property change before any of its
            ' dependents.
            MyBase.OnPropertyChanged(PropertyName)

            ' Sonst immer auslösen
            If Not _EnableRecursiveOnPropertyChanged Then Return

            Dim PropDep As List(Of PropertyDependency) = Nothing
            ' A property that nothing depends on stops here, and so does Nothing, which has already
            ' announced every property.
            If PropertyName Is Nothing OrElse Not Dependencies.TryGetValue(PropertyName, PropDep) Then Return
            ' Dependents are notified transitively through the recursive call below, so declared
            ' dependencies must not form a cycle.
            For Each Dep In PropDep

                If Dep.IsCommand Then ' OnCanExecuteChanged
                    ' Ziel-Objekt
                    Dim C = Dep.PropertyInfo.GetValue(Me, Nothing)
                    ' A command property that still returns Nothing is skipped.
                    If C IsNot Nothing Then
                        ' The cast holds because LoadDependencies accepted only
                        ' DelegateCommand-typed properties. The command gets CanExecuteChanged
                        ' instead of a PropertyChanged for the command property.
                        CType(C, DelegateCommand).OnCanExecuteChanged()
                    End If
                Else ' OnPropertyChanged

                    ' Die Änderung wird an die abhängige Property weitergegeben
                    OnPropertyChanged(Dep.Name)

                End If

            Next

        End Sub

        ''' <summary>
        ''' Overload of <see cref="OnPropertyChanged(String)"/>.
        ''' </summary>
        ''' <param name="PropertyNames"><see cref="OnPropertyChanged(String)"/> will be called for all elements of <paramref name="PropertyNames"/>.</param>
        <DebuggerStepThrough()>
        Protected Overrides Sub OnPropertyChanged(ParamArray PropertyNames As String())
            ' Each name runs its full dependency chain, so a dependent shared by several names is
            ' notified once per name.
            For Each Name In PropertyNames
                OnPropertyChanged(Name)
            Next
        End Sub

        ''' <summary>
        ''' Returns if the code currently runs in a designer.
        ''' </summary>
        ''' <value><see langword="True"/> if this view-model will be fully loaded in a designer.</value>
        Public Shared ReadOnly Property IsInDesignMode As Boolean
            <DebuggerStepThrough()>
            Get
                ' A new DependencyObject has no local value, so this reads the default of the
                ' attached IsInDesignMode property, which only a designer changes. At run time the
                ' result is False.
                Return System.ComponentModel.DesignerProperties.GetIsInDesignMode(New DependencyObject)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A base class for a workpiece view model of type <typeparamref name="T"/> providing a default implementation of <see cref="INotifyPropertyChanged"/>, with some advanced methods which checks properties and tries to inform other properties about this change so they can update it step by step.
    ''' </summary>
    ''' <typeparam name="T">Type to wrap.</typeparam>
    <DebuggerNonUserCode>
    Public MustInherit Class ViewModelBase(Of T) : Inherits ViewModelBase : Implements IViewModel(Of T)
#Region "Properties"

        ''' <summary>
        ''' Returns the object which this viewmodel wraps.
        ''' </summary>
        ''' <value>The object which is projected by the view-model.</value>
        ''' <returns>The current target.</returns>
        ''' <remarks>Can only set in the instance. Use <see cref="ExtendedChangeIfDifferent(Of T)"/> to change the target and all dependent properties with only one call.</remarks>
        Public Property Target As T Implements IViewModel(Of T).Target
            <DebuggerStepThrough()>
            Get
                Return Me._Target
            End Get
            <DebuggerStepThrough()>
            Protected Set(NewValue As T)
                ' The setter is Protected, so only the instance and derived types can replace the
                ' target.
                Me.ExtendedChangeIfDifferent(_Target, NewValue, "Target")
            End Set
        End Property
        Private _Target As T

#End Region
#Region "Construction and disposing"

        ''' <summary>
        ''' Creates an new instance of the ViewModelBase.
        ''' </summary>
        <DebuggerStepThrough()>
        Public Sub New()
            ' For a value type T, Nothing is the type's default value, not a null reference.
            _Target = Nothing
        End Sub

        ''' <summary>
        ''' Creates an new instance of the ViewModelBase.
        ''' </summary>
        ''' <param name="NewTarget">Initial target.</param>
        <DebuggerStepThrough()>
        Public Sub New(NewTarget As T)
            ' The constructors write the field directly and bypass the setter, so no change
            ' notification is raised for the initial target.
            _Target = NewTarget
        End Sub

        ''' <summary>
        ''' Creates an new instance of the ViewModelBase.
        ''' </summary>
        ''' <param name="NewEnableRecursiveOnPropertyChanged">Determines if <see cref="ViewModelBase.EnableRecursiveOnPropertyChanged"/>.</param>
        ''' <param name="NewTarget">Initial target.</param>
        <DebuggerStepThrough()>
        Public Sub New(NewEnableRecursiveOnPropertyChanged As Boolean, NewTarget As T)
            ' The base constructor runs first, so any dependency scan happens while _Target still
            ' holds its default.
            MyBase.New(NewEnableRecursiveOnPropertyChanged)
            _Target = NewTarget
        End Sub


#End Region
    End Class

End Namespace
