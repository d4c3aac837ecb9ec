' Runs a list of button actions as one. A press is passed to each sub-action in list order, and
' the release is passed in reverse order unless ReverseOrderOnKeyUp is cleared. Each
' SequenceActionSubAction wraps one ButtonKeyBindingActionBase and forwards its PublicAction
' event. SequenceAction forwards those events again by subscribing whenever an item enters or
' leaves Actions. Serialize writes the flag and each inner action's own XML under an Actions
' element, and the deserializing constructor reads the same shape back.
Imports DrateVo
Imports DrateVo.Extensions

Namespace KeyBinding.Actions.Button
<DisplayName("Mehrere Aktionen in Folge")>
<KeyBindingActionInputKind(GamepadData.GamepadInputKind.Button)>
<Serialization.SerializableThing("SequenceAction")>
Public Class SequenceAction
    Inherits ButtonKeyBindingActionBase

    ''' <summary>
    ''' When True, release events go to the sub-actions last-to-first, so the action pressed last is
    ''' released first.
    ''' </summary>
    Public Property ReverseOrderOnKeyUp As Boolean
        Get
            Return _ReverseOrderOnKeyUp
        End Get
        Set(value As Boolean)
            ExtendedChangeIfDifferent(_ReverseOrderOnKeyUp, value, "ReverseOrderOnKeyUp")
        End Set
    End Property
    Private _ReverseOrderOnKeyUp As Boolean = True
    ''' <summary>
    ''' WithEvents lets the ItemAdded and ItemRemoved handlers below attach and detach the
    ''' PublicAction forwarding for each item.
    ''' </summary>
    Private WithEvents _Actions As New TypedObservableCollection(Of SequenceActionSubAction)
    Public ReadOnly Property Actions As TypedObservableCollection(Of SequenceActionSubAction)
        Get
            Return _Actions
        End Get
    End Property
    Private Sub Actions_ItemAdded(sender As Object, e As DrateVo.ItemEventArgs(Of SequenceActionSubAction)) Handles _Actions.ItemAdded
        AddHandler e.Item.PublicAction, AddressOf Action_PublicAction
    End Sub
    ''' <summary>
    ''' Detaching on removal stops a removed item from still raising PublicAction through this
    ''' sequence.
    ''' </summary>
    Private Sub Actions_ItemRemoved(sender As Object, e As DrateVo.ItemEventArgs(Of SequenceActionSubAction)) Handles _Actions.ItemRemoved
        RemoveHandler e.Item.PublicAction, AddressOf Action_PublicAction
    End Sub

    Private Sub Action_PublicAction(sender As Object, e As KeyBindingPublicActionEventArgs)
        OnPublicAction(e)
    End Sub


    ''' <summary>
    ''' Press and release reach every sub-action with the same gamepad; only the order differs.
    ''' </summary>
    Protected Overrides Sub OnIsButtonDownChanged(IsButtonDown As Boolean, SenderGamepad As GamepadData.Gamepad)
        If IsButtonDown Then
            For Each Action In Actions
                Action.Action.UpdateIsButtonDown(True, SenderGamepad)
            Next
        Else
            ' DirectCast gives both branches of If the same IEnumerable type, and Reverse
            ' enumerates the collection backwards without changing it.
            For Each Action In If(ReverseOrderOnKeyUp, Actions.Reverse, DirectCast(Actions, IEnumerable(Of SequenceActionSubAction)))
                Action.Action.UpdateIsButtonDown(False, SenderGamepad)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Passes the replacement down to every sub-action, since the sequence itself holds no
    ''' configuration reference.
    ''' </summary>
    Public Overrides Sub ReplaceReferencedConfiguration(ToReplace As Configurations.KeyBindingConfiguration, ReplaceWith As Configurations.KeyBindingConfiguration)
        For Each Action In Actions
            Action.Action.ReplaceReferencedConfiguration(ToReplace, ReplaceWith)
        Next
    End Sub

    ''' <summary>
    ''' Each sub-action is cloned through SequenceActionSubAction.Clone, which clones its inner
    ''' action as well.
    ''' </summary>
    Public Overrides Function Clone() As KeyBindingAction
        Dim Result As New SequenceAction()
        Result.ReverseOrderOnKeyUp = Me.ReverseOrderOnKeyUp
        Result.Actions.AddRange(Me.Actions.Select(Function(Item) Item.Clone()))
        Return Result
    End Function


    Public Sub New()

    End Sub


    ''' <summary>
    ''' The Actions element holds each inner action's Serialize output in list order; the wrapper
    ''' objects leave nothing of their own in the XML.
    ''' </summary>
    Public Overrides Function Serialize(Context As Serialization.SerializationContext) As XElement
        Dim XmlNamespace As XNamespace = ""
        Dim XName_SequenceAction As XName = XmlNamespace.GetName("SequenceAction")
        Dim XName_ReverseOrderOnKeyUp As XName = XmlNamespace.GetName("ReverseOrderOnKeyUp")
        Dim XName_Actions As XName = XmlNamespace.GetName("Actions")

        Dim Result As New XElement(XName_SequenceAction)
        Result.Add(New XAttribute(XName_ReverseOrderOnKeyUp, Me.ReverseOrderOnKeyUp))

        Dim XElement_Actions As New XElement(XName_Actions)
        XElement_Actions.Add(Me.Actions.Select(Function(Item) Item.Action.Serialize(Context)))
        Result.Add(XElement_Actions)

        Return Result
    End Function
    ''' <summary>
    ''' Reads the layout Serialize writes. Any child of Actions that deserializes to something other
    ''' than a button action aborts with a DeserializationException, matching the rule that the
    ''' sub-action's Action property type already enforces.
    ''' </summary>
    Public Sub New(Context As Serialization.DeserializationContext, Source As XElement)
        Dim XmlNamespace As XNamespace = ""
        Dim XName_Actions As XName = XmlNamespace.GetName("Actions")

        ReverseOrderOnKeyUp = XmlExtensions.GetAttributeBoolean(Source, "ReverseOrderOnKeyUp")

        ' Elements(XName_Actions).Elements() yields nothing if there is no Actions element, which
        ' leaves an empty sequence.
        For Each XElem In Source.Elements(XName_Actions).Elements()
            Dim Action As KeyBindingAction = Context.DeserializeAction(XElem)
            If Not TypeOf Action Is ButtonKeyBindingActionBase Then Throw New Serialization.DeserializationException("Aktionen in SequenceAction müssen von ButtonKeyBindingActionBase erben.")

            Actions.Add(New SequenceActionSubAction() With {.Action = DirectCast(Action, ButtonKeyBindingActionBase)})
        Next
    End Sub

End Class
''' <summary>
''' Holds one step of a sequence and re-raises its current action's PublicAction with itself as
''' sender.
''' </summary>
Public Class SequenceActionSubAction
    Inherits Wpf.NotifyPropertyChanged

    Public Event PublicAction As EventHandler(Of KeyBindingPublicActionEventArgs)
    Protected Sub OnPublicAction(e As KeyBindingPublicActionEventArgs)
        RaiseEvent PublicAction(Me, e)
    End Sub

    Public Property Action As ButtonKeyBindingActionBase
        Get
            Return _Action
        End Get
        Set(value As ButtonKeyBindingActionBase)
            Dim OldAction As ButtonKeyBindingActionBase = _Action
            ' Handlers move only when ExtendedChangeIfDifferent reports a change, so assigning the
            ' same action twice does not subscribe it twice.
            If ExtendedChangeIfDifferent(_Action, value, "Action") Then
                If OldAction IsNot Nothing Then RemoveHandler OldAction.PublicAction, AddressOf Action_PublicAction
                If value IsNot Nothing Then AddHandler value.PublicAction, AddressOf Action_PublicAction
            End If
        End Set
    End Property
    Private _Action As ButtonKeyBindingActionBase = Nothing
    Private Sub Action_PublicAction(sender As Object, e As KeyBindingPublicActionEventArgs)
        OnPublicAction(e)
    End Sub

    Public Function Clone() As SequenceActionSubAction
        Return New SequenceActionSubAction() With {
            .Action = DirectCast(Action.Clone(), ButtonKeyBindingActionBase)
        }
    End Function
End Class
End Namespace
