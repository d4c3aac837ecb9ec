Imports GamepadControl.GamepadData
Imports System.ComponentModel
Imports GamepadControl.KeyBinding.Configurations
Imports GamepadControl.KeyBinding.Actions.Button
Imports System.Windows
Imports System.Windows.Threading
Imports GamepadControl.KeyBinding.Actions
Imports System.IO
Imports DrateVo
Imports DrateVo.Extensions

Namespace Views.MainWindow
Partial Public Class MainWindow

    Private WithEvents _Configurations As New TypedObservableCollection(Of KeyBindingConfiguration)
    Public ReadOnly Property Configurations As TypedObservableCollection(Of KeyBindingConfiguration)
        Get
            Return _Configurations
        End Get
    End Property
    Private Sub Configurations_ItemAdded(sender As Object, e As ItemEventArgs(Of KeyBindingConfiguration)) Handles _Configurations.ItemAdded
        ' Each configuration in the list has its public actions routed here; the handler is
        ' detached again on removal so removed configurations no longer reach this window.
        AddHandler e.Item.PublicAction, AddressOf Configuration_PublicAction
    End Sub
    Private Sub Configurations_ItemRemoved(sender As Object, e As ItemEventArgs(Of KeyBindingConfiguration)) Handles _Configurations.ItemRemoved
        RemoveHandler e.Item.PublicAction, AddressOf Configuration_PublicAction
    End Sub

    Private WithEvents _Gamepads As New TypedObservableCollection(Of Gamepad)
    Public ReadOnly Property Gamepads As TypedObservableCollection(Of Gamepad)
        Get
            Return _Gamepads
        End Get
    End Property
    Private Sub Gamepads_ItemAdded(sender As Object, e As ItemEventArgs(Of Gamepad)) Handles _Gamepads.ItemAdded
        AddHandler e.Item.PropertyChanged, AddressOf Gamepads_Item_PropertyChanged
    End Sub
    Private Sub Gamepads_ItemRemoved(sender As Object, e As ItemEventArgs(Of Gamepad)) Handles _Gamepads.ItemRemoved
        RemoveHandler e.Item.PropertyChanged, AddressOf Gamepads_Item_PropertyChanged
    End Sub
    ''' <summary>
    ''' Adding or removing a gamepad can change whether any gamepad still qualifies for polling.
    ''' </summary>
    Private Sub Gamepads_TypedCollectionChanged(sender As Object, e As EventArgs) Handles _Gamepads.TypedCollectionChanged
        UpdateTimerEnabledStates()
    End Sub

    Private Sub Gamepads_Item_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName
            ' These are the two properties the timer condition reads; other changes do not affect
            ' it.
            Case "Configuration", "IsActive"
                UpdateTimerEnabledStates()
        End Select
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        'Das Fenster zeigt als Datenquelle auf das ViewModel.
        ViewModel = CType(Me.DataContext, MainWindowViewModel)

        'Für jedes der vorhandenen Gamepads soll eine Synchronisation aktiviert werden.
        Gamepads.Add(New Gamepad(PlayerNumber.One))
        ' All four gamepads must exist before LoadSettings, which looks each one up by player
        ' number; their PropertyChanged handlers are then already attached.
        Gamepads.Add(New Gamepad(PlayerNumber.Two))
        Gamepads.Add(New Gamepad(PlayerNumber.Three))
        Gamepads.Add(New Gamepad(PlayerNumber.Four))

        'Die Einstellungen der letzten Session laden.
        LoadSettings()

        'Die Liste der Konfigurationen verbindet zwei gebundene Quellen und kann daher direkt gebunden werden.
        ViewModel.Configurations = New DrateVo.Wpf.ViewModelCollection(Of KeyBindingConfiguration, KeyBindingConfigurationViewModel)(New DrateVo.Wpf.ObservableCollectionSource(Of KeyBindingConfiguration)(Configurations))
        ViewModel.Configurations.SynchronizeWithList(Configurations)

        ' Nothing is selected when there are no configurations.
        If Not Configurations.Count = 0 Then
            ViewModel.SelectedConfiguration = ViewModel.Configurations.FindViewModel(Configurations(0))
        End If

        ViewModel.Gamepads = New DrateVo.Wpf.ViewModelCollection(Of Gamepad, GamepadViewModel)(New DrateVo.Wpf.ObservableCollectionSource(Of Gamepad)(Gamepads))
        ViewModel.Gamepads.SynchronizeWithList(Gamepads)
        If Not Gamepads.Count = 0 Then
            ViewModel.SelectedGamepad = ViewModel.Gamepads.FindViewModel(Gamepads(0))
        End If

        UpdateTimerEnabledStates()
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        SaveSettings()
        MyBase.OnClosing(e)
    End Sub

    Private WithEvents ViewModel As MainWindowViewModel
    Private Sub ViewModel_ConfigurationRemove(Configuration As KeyBindingConfigurationViewModel) Handles ViewModel.ConfigurationRemove
        ' The deletion is saved straight away, so it is permanent once confirmed.
        If MessageBox.Show("Soll diese Konfiguration wirklich gelöscht werden? Dies kann nicht rückgängig gemacht werden!", "Wirklich löschen?", MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
            Configurations.Remove(Configuration.Target)
            ' Nothing may point at the removed configuration any more, or saving cannot name it.
            For Each Gamepad In Gamepads
                If Gamepad.Configuration Is Configuration.Target Then Gamepad.Configuration = Nothing
            Next
            ReplaceReferencedConfiguration(Configuration.Target, Nothing)
            SaveSettings()
        End If
    End Sub
    Private Sub ViewModel_ConfigurationMoveUp(Configuration As KeyBindingConfigurationViewModel) Handles ViewModel.ConfigurationMoveUp
        Dim CurrentIndex As Integer = Configurations.IndexOf(Configuration.Target)
        ' The first entry cannot move further up.
        If CurrentIndex > 0 Then
            Configurations.Move(CurrentIndex, CurrentIndex - 1)
            SaveSettings()
        End If
    End Sub
    Private Sub ViewModel_ConfigurationMoveDown(Configuration As KeyBindingConfigurationViewModel) Handles ViewModel.ConfigurationMoveDown
        Dim CurrentIndex As Integer = Configurations.IndexOf(Configuration.Target)
        ' The last entry cannot move further down.
        If CurrentIndex < Configurations.Count - 1 Then
            Configurations.Move(CurrentIndex, CurrentIndex + 1)
            SaveSettings()
        End If
    End Sub
    ''' <summary>
    ''' The dialog works on a clone, so cancelling leaves the original and every reference to it
    ''' unchanged.
    ''' </summary>
    Private Sub ViewModel_ConfigurationEdit(Configuration As KeyBindingConfigurationViewModel) Handles ViewModel.ConfigurationEdit
        ' Man muss schon etwas tricksen, um mehrstufige Abhängigkeiten innerhalb der View zu realisieren.
        ' Zuerst erstellen wir den Dialog - hierfür wird eine Liste aller anderen Konfigurationen benötigt.
        Dim Dialog As New Views.KeyBindingConfigurationDialog.KeyBindingConfigurationDialog(Configurations.ExceptItem(Configuration.Target), Configuration.Target.Clone()) With {.Owner = Me}

        ' Wenn der Dialog bestätigt wurde, wurde eine neue Konfiguration erstellt, die ein Duplikat des Original-Wertes mit Änderungen der durch den Dialog bereitgestellten Werte ist.
        If Dialog.ShowDialog() Then

            ' Mit diesen beiden Variablen kann der Typ abgekürzt werden.
            Dim Original As KeyBindingConfiguration = Configuration.Target
            Dim Edited As KeyBindingConfiguration = Dialog.EditedConfiguration

            ' Wenn irgendein in Benutzung befindliches Gamepad (auch ein nicht aktives!) die zu bearbeitende Konfiguration ausgewählt hat, muss das neue Element entsprechend referenziert werden.
            ' They are taken before the list entry is swapped, since the swap makes each pad's
            ' configuration ComboBox write Nothing back, and repointed after it, once the ComboBox
            ' can select the edited version; inactive gamepads are included, so they resume with it.
            Dim GamepadsUsingOriginal = Gamepads.Where(Function(Gamepad) Gamepad.Configuration Is Original).ToList()

            ' Die alte Konfiguration muss aus der Liste entfernt werden - durch ein Duplikat ersetzen.
            Configurations(Configurations.IndexOf(Configuration.Target)) = Edited

            For Each Gamepad In GamepadsUsingOriginal
                Gamepad.Configuration = Edited
            Next

            ' Über die gesamte Liste iterieren und bei Bedarf ersetzen. 
            ' This runs after the swap, so the edited configuration is scanned too and its
            ' references to the original are redirected to itself.
            ReplaceReferencedConfiguration(Original, Edited)

            SaveSettings()
        End If
    End Sub
    ''' <summary>
    ''' Points every action of every listed configuration that refers to ToReplace at ReplaceWith.
    ''' </summary>
    Private Sub ReplaceReferencedConfiguration(ToReplace As KeyBindingConfiguration, ReplaceWith As KeyBindingConfiguration)
        For Each OtherConfiguration In Configurations
            For Each Entry In OtherConfiguration.Actions
                Entry.Action.ReplaceReferencedConfiguration(ToReplace, ReplaceWith)
            Next
        Next
    End Sub

#Region "UI-Events"
    Private Sub AddNewConfiguration(ByVal sender As Object, ByVal e As RoutedEventArgs)
        With Configurations
            .Add(New KeyBindingConfiguration() With {.Name = "Neue Konfiguration"})
        End With
        SaveSettings()
    End Sub
#End Region

    'Spezielle Handhabung:
    ' - Change Configuration
    ' - Multi Actions
    Private Sub Configuration_PublicAction(ByVal sender As Object, ByVal e As KeyBindingPublicActionEventArgs)
        ' The match is on the exact runtime type; a subclass of either event-args type falls
        ' through and is ignored.
        Select Case e.GetType()
            Case GetType(ChangeConfigurationAction.ChangeConfigurationRequestedEventArgs)
                Dim ChangeConfigurationRequest = DirectCast(e, ChangeConfigurationAction.ChangeConfigurationRequestedEventArgs)
                ' The gamepad's configuration change raises PropertyChanged, which re-evaluates
                ' the timers; saving keeps the choice across restarts.
                e.SenderGamepad.Configuration = ChangeConfigurationRequest.NewConfiguration
                SaveSettings()

                ' Wenn eine Multi-Action ausgeführt wird, öffnet sie ein MultiActionSelectorWindow.
            Case GetType(MultiAction.MultiActionInvokedEventArgs)

                Dim Action = DirectCast(e.SenderAction, MultiAction)
                Dim CurrentCursorPos = System.Windows.Forms.Cursor.Position
                ' The selector is centred on the current mouse position, taken from the screen
                ' cursor.
                OpenMultiActionSelectorWindow(e.SenderGamepad, Action, New Point(CurrentCursorPos.X, CurrentCursorPos.Y))
        End Select
    End Sub

    Private Sub OpenMultiActionSelectorWindow(ByVal SenderGamepad As Gamepad, ByVal Action As MultiAction, ByVal CenterOnScreen As Point)
        ' Zuerst wird das Fenster erstellt.
        Dim Selector As New Views.MultiActionSelectorWindow.MultiActionSelectorWindow(Action, CenterOnScreen) With {.Owner = Me}

        ' Das Gamepad wird als TemporaryInterceptor hinzugefügt, sodass es nun den Selector nutzt, um Button-Debounce-Events abzufangen.
        ' Auf diese Weise kann er gesteuert und navigiert werden.
        SenderGamepad.TemporaryInterceptor = Selector
        AddHandler Selector.Closed, Sub()
                                        ' Another selector may have replaced this one in the
                                        ' meantime; only this selector's own registration is
                                        ' cleared.
                                        If SenderGamepad.TemporaryInterceptor Is Selector Then
                                            SenderGamepad.TemporaryInterceptor = Nothing
                                        End If
                                    End Sub
        Selector.Show()
    End Sub

    Private DebugWindowInstance As Views.DebugGamepadStatesWindow.DebugGamepadStatesWindow = Nothing
    Private Sub OpenDebugWindow() Handles ViewModel.OpenDebugWindow
        ' Only one debug window exists at a time; a second request just focuses it.
        If DebugWindowInstance Is Nothing Then
            DebugWindowInstance = New Views.DebugGamepadStatesWindow.DebugGamepadStatesWindow() With {.Owner = Me}
            AddHandler DebugWindowInstance.Closed, AddressOf DebugWindowInstance_Closed
            DebugWindowInstance.Show()
        Else
            DebugWindowInstance.Focus()
        End If
    End Sub
    Private Sub DebugWindowInstance_Closed(ByVal sender As Object, ByVal e As EventArgs)
        ' Clearing the field lets the next request create a fresh window.
        DebugWindowInstance = Nothing
    End Sub


#Region "GamepadSync und Timing"
    ' FPS beim Pollen
    Private WithEvents GamepadPollTimer As New DispatcherTimer With {.Interval = TimeSpan.FromMilliseconds(20), .IsEnabled = False}
    ''' <summary>
    ''' Continuous actions run up to 200 times per second and scale their effect by DeltaTime, so
    ''' the result does not depend on the actual tick rate.
    ''' </summary>
    Private WithEvents ContinuousActionTimer As New DispatcherTimer With {.Interval = TimeSpan.FromMilliseconds(5), .IsEnabled = False}

    Private Sub UpdateTimerEnabledStates()
        ' Beide Timer sind aktiv, wenn mindestens ein Gamepad aktiv und eine Konfiguration zugewiesen ist.
        GamepadPollTimer.IsEnabled = Gamepads.Any(Function(i) Not i.Configuration Is Nothing AndAlso i.IsActive)
        ' The timestamp is dropped whenever the timers switch on or off, so the first tick after a
        ' pause does not count the paused time as elapsed.
        If Not ContinuousActionTimer.IsEnabled = GamepadPollTimer.IsEnabled Then
            ContinuousActionTimer.IsEnabled = GamepadPollTimer.IsEnabled
            HasTickTimestamp = False
        End If
    End Sub

    Private Sub GamepadPollTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles GamepadPollTimer.Tick
        For Each Gamepad In Gamepads
            Gamepad.UpdateStateAndApplyConfigurationForButtonActions()
        Next
    End Sub

    Private TickTimestamp As Date
    Private HasTickTimestamp As Boolean
    Private Sub ContinuousActionTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ContinuousActionTimer.Tick
        Dim CurrentTime As Date = Date.Now
        Dim DeltaTime As Double

        ' Real elapsed time is used because ticks can arrive late; a tick 16 ms after the last one
        ' gives 0.016 instead of 0.005.
        If HasTickTimestamp Then
            DeltaTime = (CurrentTime - TickTimestamp).TotalSeconds
        Else
            ' With no previous tick, the nominal interval stands in: 5 ms gives 0.005 seconds.
            DeltaTime = ContinuousActionTimer.Interval.TotalSeconds
        End If

        TickTimestamp = CurrentTime
        HasTickTimestamp = True

        For Each Gamepad In Gamepads
            ' Continuous actions are applied only for gamepads that are active and have a
            ' configuration, matching the condition that enables the timers.
            If Gamepad.IsActive AndAlso Gamepad.Configuration IsNot Nothing Then
                For Each Binding In Gamepad.Configuration.Actions
                    If (TypeOf (Binding.Action) Is IContinuousAction) Then
                        DirectCast(Binding.Action, IContinuousAction).ApplyAction(Gamepad, DeltaTime)
                    End If
                Next
            End If
        Next
    End Sub
#End Region

#Region "Speichern und Laden der Einstellungen"
    Public ReadOnly Property SettingsDirectoryPath As String
        Get
            ' The path is computed once and reused on later calls.
            Static Result As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GamepadControl")
            Return Result
        End Get
    End Property
    Public ReadOnly Property SettingsFilePath As String
        Get
            Static Result As String = IO.Path.Combine(SettingsDirectoryPath, "Settings.xml")
            Return Result
        End Get
    End Property

    Private Sub SaveSettings()
        If Not IO.Directory.Exists(SettingsDirectoryPath) Then
            IO.Directory.CreateDirectory(SettingsDirectoryPath)
        End If

        Dim SerializationContext As New KeyBinding.Serialization.SerializationContext

        For Each Configuration As KeyBindingConfiguration In Configurations
            ' Identifiers are new for every save and only link entries within one file;
            ' configurations are matched by reference, so duplicate names are allowed. They must
            ' all be registered before any action is serialized, since actions resolve other
            ' configurations through this context.
            SerializationContext.ReferencableConfigurations.Add(Configuration, Guid.NewGuid())
        Next

        'Die Generierung der XElement-Struktur erfolgt vom äußeren Element nach innen. Eine Beschreibung findet über den Kommentar jedes einzelnen Abschnitts statt.
        ' - Settings -> ist das "Root"-Element der Datei
        ' - Settings/Configurations -> alle Konfigurationen mit Aktionen (vollständig)
        ' - Settings/Gamepads -> hier findet die Zuordnung der Konfiguration zum Gamepad statt

        Dim Result = <Settings>
                         <Configurations>
                             <%= SerializationContext.ReferencableConfigurations.Select(
                                 Function(i) <Configuration Name=<%= i.Key.Name %> Identifier=<%= i.Value %>>
                                                 <Actions>
                                                     <%= From j In i.Key.Actions Select <BoundAction Input=<%= j.Input %>><%= j.Action.Serialize(SerializationContext) %></BoundAction> %>
                                                 </Actions>
                                             </Configuration>) %>
                         </Configurations>
                         <Gamepads>
                             <%= From i In Gamepads Select <Gamepad PlayerNumber=<%= i.PlayerNumber %> IsActive=<%= i.IsActive %> Configuration=<%= If(i.Configuration Is Nothing, Nothing, CObj(SerializationContext.GetConfigurationIdentifier(i.Configuration))) %>/> %>
                         </Gamepads>
                     </Settings>

        'Die Datei im Einstellungsverzeichnis als "Settings.xml" speichern.
        Result.Save(SettingsFilePath)
    End Sub
    Private Sub LoadSettings()
        ' Without a settings file, the list stays empty and every gamepad keeps its default state.
        If Not IO.File.Exists(SettingsFilePath) Then Exit Sub
        Dim ToBeLoaded_Configurations As New List(Of Tuple(Of KeyBindingConfiguration, XElement))
        Dim Data = XElement.Load(SettingsFilePath)

        Dim Context As New KeyBinding.Serialization.DeserializationContext

        ' First pass: every configuration is created and registered under its identifier before
        ' any action is read, so actions can refer to configurations that appear later in the
        ' file.
        For Each Configuration As XElement In Data.<Configurations>.Elements()
            Dim New_Configuration As New KeyBindingConfiguration With {.Name = Configuration.GetAttributeString("Name")}
            ToBeLoaded_Configurations.Add(Tuple.Create(
              New_Configuration,
                Configuration
                ))

            Context.ReferencableConfigurations.Add(
                Configuration.GetAttributeGuid("Identifier"),
                New_Configuration
                )
        Next

        For Each Configuration As Tuple(Of KeyBindingConfiguration, XElement) In ToBeLoaded_Configurations
            For Each Action_Definition In Configuration.Item2.<Actions>.Elements()
                Dim New_Action As New KeyBinding.Configurations.BoundAction
                New_Action.Input = Action_Definition.GetAttributeEnum(Of GamepadInput)("Input")
                ' Single requires exactly one child element per BoundAction; none or several
                ' throws.
                New_Action.Action = Context.DeserializeAction(Action_Definition.Elements().Single)
                Configuration.Item1.Actions.Add(New_Action)
            Next
        Next
        ' The live list is replaced only after every action has been parsed.
        Configurations.Clear()
        Configurations.AddRange(ToBeLoaded_Configurations.Select(Function(i) i.Item1))


        For Each Gp In Data.<Gamepads>.Elements()
            Dim ParsedNumber As PlayerNumber = Gp.GetAttributeEnum(Of PlayerNumber)(NameOf(Gamepad.PlayerNumber))
            Dim ParsedIsActive As Boolean = Gp.GetAttributeBoolean(NameOf(Gamepad.IsActive))
            ' A gamepad saved without a configuration has no Configuration attribute, because an
            ' embedded Nothing attribute value is left out of the XML literal; it comes back as
            ' Nothing here.
            Dim ParsedConfiguration As Guid? = Gp.TryGetAttributeGuid(NameOf(Gamepad.Configuration), False)

            ' Single requires the saved player number to match exactly one of the four gamepads,
            ' which are added before LoadSettings is called.
            With Gamepads.Single(Function(a) a.PlayerNumber = ParsedNumber)
                If ParsedConfiguration Is Nothing Then
                    .Configuration = Nothing
                Else
                    .Configuration = Context.GetConfigurationByIdentifier(ParsedConfiguration.Value)
                End If
                ' IsActive is set after Configuration; either change re-evaluates the timers.
                .IsActive = ParsedIsActive
            End With
        Next
    End Sub
#End Region

End Class
End Namespace
