' Defines a button action that, when the bound button is released, publishes an event naming
' itself, and holds four lists of named sub-actions grouped as up, down, left and right. Each
' sub-action wraps another button action. Public events raised by a wrapped action travel through
' its sub-action and then through this action's OnPublicAction, using handlers attached when a
' sub-action enters a list and detached when it leaves. Cloning, configuration replacement and XML
' reading and writing each walk the four lists in the order up, down, left, right. The XML layout
' written by Serialize is the one the deserializing constructor reads back.
Imports DrateVo
Imports DrateVo.Extensions

Namespace KeyBinding.Actions.Button
    <KeyBinding.Serialization.SerializableThing("MultiAction")>
    <KeyBindingActionInputKind(GamepadData.GamepadInputKind.Button)>
    <ComponentModel.DisplayName("Auswahl aus mehreren Aktionen")>
    Public Class MultiAction
        Inherits ButtonKeyBindingActionBase

#Region "Public Classes"
        ''' <summary>
        ''' Carries only the gamepad and the sending action. Its type is what sets the release
        ''' announcement apart from the forwarded sub-action events that this class also publishes.
        ''' </summary>
        Class MultiActionInvokedEventArgs
            Inherits KeyBindingPublicActionEventArgs

            Sub New(ByVal NewSenderGamepad As GamepadData.Gamepad, ByVal NewSenderAction As KeyBindingAction)
                MyBase.New(NewSenderGamepad, NewSenderAction)
            End Sub
        End Class
#End Region

#Region "Public Properties"
        ''' <summary>
        ''' Each list is declared WithEvents so the ItemAdded and ItemRemoved handlers below see
        ''' membership changes. The property is read-only, so the instance those handlers watch
        ''' cannot be swapped out.
        ''' </summary>
        Private WithEvents _UpActions As New TypedObservableCollection(Of MultiActionSubAction)
        Public ReadOnly Property UpActions As TypedObservableCollection(Of MultiActionSubAction)
            Get
                Return _UpActions
            End Get
        End Property

        Private WithEvents _DownActions As New TypedObservableCollection(Of MultiActionSubAction)
        Public ReadOnly Property DownActions As TypedObservableCollection(Of MultiActionSubAction)
            Get
                Return _DownActions
            End Get
        End Property

        Private WithEvents _LeftActions As New TypedObservableCollection(Of MultiActionSubAction)
        Public ReadOnly Property LeftActions As TypedObservableCollection(Of MultiActionSubAction)
            Get
                Return _LeftActions
            End Get
        End Property

        Private WithEvents _RightActions As New TypedObservableCollection(Of MultiActionSubAction)
        Public ReadOnly Property RightActions As TypedObservableCollection(Of MultiActionSubAction)
            Get
                Return _RightActions
            End Get
        End Property

        ''' <summary>
        ''' Subscribes to the sub-action's PublicAction when it enters any of the four lists, so
        ''' events from its wrapped action reach Action_PublicAction. The same handler serves all
        ''' four lists, so the list an event came from is not passed on.
        ''' </summary>
        Private Sub Actions_ItemAdded(ByVal sender As Object, ByVal e As ItemEventArgs(Of MultiActionSubAction)) Handles _DownActions.ItemAdded, _LeftActions.ItemAdded, _RightActions.ItemAdded, _UpActions.ItemAdded
            AddHandler e.Item.PublicAction, AddressOf Action_PublicAction
        End Sub
        ''' <summary>
        ''' Detaches the handler added on insertion, so a removed sub-action stops forwarding events
        ''' into this action.
        ''' </summary>
        Private Sub Actions_ItemRemoved(ByVal sender As Object, ByVal e As ItemEventArgs(Of MultiActionSubAction)) Handles _DownActions.ItemRemoved, _LeftActions.ItemRemoved, _RightActions.ItemRemoved, _UpActions.ItemRemoved
            RemoveHandler e.Item.PublicAction, AddressOf Action_PublicAction
        End Sub
        ''' <summary>
        ''' Re-raises the forwarded arguments unchanged through this action's own OnPublicAction, so
        ''' listeners of the MultiAction receive nested events as they were created.
        ''' </summary>
        Private Sub Action_PublicAction(ByVal sender As Object, ByVal e As KeyBindingPublicActionEventArgs)
            Me.OnPublicAction(e)
        End Sub
#End Region

#Region "Overrides"
        ''' <summary>
        ''' Only a release (IsButtonDown False) publishes anything; a press is ignored. No
        ''' sub-action is run here; only the announcement that this action fired is raised.
        ''' </summary>
        Protected Overrides Sub OnIsButtonDownChanged(ByVal IsButtonDown As Boolean, ByVal SenderGamepad As GamepadControl.GamepadData.Gamepad)
            If Not IsButtonDown Then
                Me.OnPublicAction(New MultiActionInvokedEventArgs(SenderGamepad, Me))
            End If
        End Sub

        ''' <summary>
        ''' Passes the replacement down to the wrapped action of every sub-action in all four lists,
        ''' so references to ToReplace nested at any depth are redirected.
        ''' </summary>
        Public Overrides Sub ReplaceReferencedConfiguration(ByVal ToReplace As Configurations.KeyBindingConfiguration, ByVal ReplaceWith As Configurations.KeyBindingConfiguration)
            For Each i In Me.UpActions
                i.Action.ReplaceReferencedConfiguration(ToReplace, ReplaceWith)
            Next
            For Each i In Me.DownActions
                i.Action.ReplaceReferencedConfiguration(ToReplace, ReplaceWith)
            Next
            For Each i In Me.LeftActions
                i.Action.ReplaceReferencedConfiguration(ToReplace, ReplaceWith)
            Next
            For Each i In Me.RightActions
                i.Action.ReplaceReferencedConfiguration(ToReplace, ReplaceWith)
            Next
        End Sub

        ''' <summary>
        ''' Fills each list of the new instance with MultiActionSubAction clones, which in turn
        ''' clone their wrapped actions, so the copy holds new sub-action objects rather than the
        ''' original ones.
        ''' </summary>
        Public Overrides Function Clone() As KeyBindingAction
            Dim Result As New MultiAction
            Result.UpActions.AddRange(Me.UpActions.Select(Function(i) i.Clone))
            Result.DownActions.AddRange(Me.DownActions.Select(Function(i) i.Clone))
            Result.LeftActions.AddRange(Me.LeftActions.Select(Function(i) i.Clone))
            Result.RightActions.AddRange(Me.RightActions.Select(Function(i) i.Clone))
            Return Result
        End Function
#End Region

#Region "Constructors"
        Sub New()
        End Sub
        ''' <summary>
        ''' Rebuilds the four lists from the shape Serialize writes. Each UpActions, DownActions,
        ''' LeftActions or RightActions child of Source holds one element per sub-action, with a
        ''' Name attribute and exactly one child element: the serialized action.
        ''' </summary>
        Sub New(ByVal Context As KeyBinding.Serialization.DeserializationContext, ByVal Source As XElement)
            Dim NsUp = XName.Get("UpActions")
            Dim NsDown = XName.Get("DownActions")
            Dim NsLeft = XName.Get("LeftActions")
            Dim NsRight = XName.Get("RightActions")
            Dim DeserializeSubAction As Func(Of XElement, MultiActionSubAction) =
                Function(Element As XElement)
                    ' Single throws if the sub-action element has no child or more than one. The
                    ' one child is turned back into an action through the context.
                    Dim Deserialized = Context.DeserializeAction(Element.Elements.Single)
                    ' Only button actions are accepted because MultiActionSubAction.Action is
                    ' typed as ButtonKeyBindingActionBase. Any other kind aborts the whole load
                    ' with a DeserializationException.
                    If Not TypeOf Deserialized Is ButtonKeyBindingActionBase Then
                        Throw New KeyBinding.Serialization.DeserializationException("Actions in MultiAction müssen von ButtonKeyBindingActionBase erben.")
                    End If
                    Dim SubAction As New MultiActionSubAction
                    SubAction.Name = Element.GetAttributeString("Name")
                    SubAction.Action = DirectCast(Deserialized, ButtonKeyBindingActionBase)
                    Return SubAction
                End Function
            ' A missing container yields an empty list, and several containers with the same name
            ' are joined in document order. The query is lazy, so a faulty sub-action throws while
            ' AddRange enumerates it.
            Me.UpActions.AddRange(From i In Source.Elements(NsUp).Elements Select DeserializeSubAction(i))
            Me.DownActions.AddRange(From i In Source.Elements(NsDown).Elements Select DeserializeSubAction(i))
            Me.LeftActions.AddRange(From i In Source.Elements(NsLeft).Elements Select DeserializeSubAction(i))
            Me.RightActions.AddRange(From i In Source.Elements(NsRight).Elements Select DeserializeSubAction(i))
        End Sub
#End Region

#Region "Serialization"
        ''' <summary>
        ''' Writes a root element holding four containers in the order up, down, left, right. Each
        ''' container has one MultiActionSubAction element per entry, with the name as an attribute
        ''' and the wrapped action's own element as its single child. An empty list still yields an
        ''' empty container.
        ''' </summary>
        Public Overrides Function Serialize(ByVal Context As KeyBinding.Serialization.SerializationContext) As System.Xml.Linq.XElement
            Dim NsRoot = XName.Get("MultiAction")
            Dim NsUp = XName.Get("UpActions")
            Dim NsDown = XName.Get("DownActions")
            Dim NsLeft = XName.Get("LeftActions")
            Dim NsRight = XName.Get("RightActions")
            Dim Root, ActionsElement As XElement
            Root = <<%= NsRoot %>></>

            ActionsElement = <<%= NsUp %>></>
            ActionsElement.Add(From i In Me.UpActions Select <MultiActionSubAction Name=<%= i.Name %>><%= i.Action.Serialize(Context) %></MultiActionSubAction>) : Root.Add(ActionsElement)
            ActionsElement = <<%= NsDown %>></>
            ActionsElement.Add(From i In Me.DownActions Select <MultiActionSubAction Name=<%= i.Name %>><%= i.Action.Serialize(Context) %></MultiActionSubAction>) : Root.Add(ActionsElement)
            ActionsElement = <<%= NsLeft %>></>
            ActionsElement.Add(From i In Me.LeftActions Select <MultiActionSubAction Name=<%= i.Name %>><%= i.Action.Serialize(Context) %></MultiActionSubAction>) : Root.Add(ActionsElement)
            ActionsElement = <<%= NsRight %>></>
            ActionsElement.Add(From i In Me.RightActions Select <MultiActionSubAction Name=<%= i.Name %>><%= i.Action.Serialize(Context) %></MultiActionSubAction>) : Root.Add(ActionsElement)

            Return Root
        End Function
#End Region
    End Class
    ''' <summary>
    ''' Pairs a name with one wrapped button action and republishes that action's PublicAction
    ''' events as its own, moving its subscription whenever Action is reassigned.
    ''' </summary>
    Public Class MultiActionSubAction
        Inherits Wpf.NotifyPropertyChanged

        Public Event PublicAction As EventHandler(Of KeyBindingPublicActionEventArgs)

        Protected Sub OnPublicAction(ByVal e As KeyBindingPublicActionEventArgs)
            RaiseEvent PublicAction(Me, e)
        End Sub

        Private _Name As String = ""
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                Me.ExtendedChangeIfDifferent(_Name, value, "Name")
            End Set
        End Property

        Private _Action As ButtonKeyBindingActionBase = Nothing
        Public Property Action As ButtonKeyBindingActionBase
            Get
                Return _Action
            End Get
            Set(ByVal value As ButtonKeyBindingActionBase)
                ' The old value is captured before ExtendedChangeIfDifferent overwrites the field.
                ' Handlers move only when that call returns True, so assigning the same action
                ' again adds no second subscription.
                Dim LastValue = _Action
                If Me.ExtendedChangeIfDifferent(_Action, value, "Action") Then
                    If LastValue IsNot Nothing Then
                        RemoveHandler LastValue.PublicAction, AddressOf Action_PublicAction
                    End If
                    If value IsNot Nothing Then
                        AddHandler value.PublicAction, AddressOf Action_PublicAction
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Forwards with this sub-action as sender, while the original arguments pass through
        ''' unchanged.
        ''' </summary>
        Private Sub Action_PublicAction(ByVal sender As Object, ByVal e As KeyBindingPublicActionEventArgs)
            Me.OnPublicAction(e)
        End Sub
        ''' <summary>
        ''' Copies the name and a clone of the wrapped action. The cast back to
        ''' ButtonKeyBindingActionBase throws if the action's Clone returns a different kind of
        ''' action.
        ''' </summary>
        Public Function Clone() As MultiActionSubAction
            Dim Result As New MultiActionSubAction
            Result.Name = Me.Name
            Result.Action = DirectCast(Me.Action.Clone, ButtonKeyBindingActionBase)
            Return Result
        End Function
    End Class
End Namespace
