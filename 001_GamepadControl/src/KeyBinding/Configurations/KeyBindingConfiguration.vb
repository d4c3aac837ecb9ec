' Holds a named key binding configuration and its bound actions in an observable collection. Every
' action added to that collection has its PublicAction event forwarded as the configuration's own
' PublicAction, so listeners subscribe once per configuration rather than once per action. Clone
' builds a separate copy that has cloned actions.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports GamepadControl.KeyBinding.Actions
Imports DrateVo
Imports DrateVo.Extensions.ListExtensions
Imports DrateVo.Wpf

Namespace KeyBinding.Configurations
''' <summary>
''' Represents a Key Binding configuration
''' </summary>
Public Class KeyBindingConfiguration
    Inherits NotifyPropertyChanged
    ''' <summary>
    ''' Handles PublicAction events from actions
    ''' </summary>
    ''' <param name="sender">The Action object</param>
    ''' <param name="e">KeyBindingPublicActionEventArgs</param>
    Public Event PublicAction As EventHandler(Of KeyBindingPublicActionEventArgs)
    ''' <summary>
    ''' Re-raises the event with this configuration as the sender, so handlers no longer see which
    ''' action sent it except through e.
    ''' </summary>
    Protected Sub OnPublicAction(ByVal e As KeyBindingPublicActionEventArgs)
        RaiseEvent PublicAction(Me, e)
    End Sub

    ''' <summary>
    ''' The default name for new configurations; Clone overwrites it with the source's name.
    ''' </summary>
    Private _Name As String = "Neue Konfiguration"
    ''' <summary>
    ''' Gets or sets the name
    ''' </summary>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ExtendedChangeIfDifferent(_Name, value, "Name")
        End Set
    End Property

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to this collection's ItemAdded and
    ''' ItemRemoved events.
    ''' </summary>
    Private WithEvents _Actions As New TypedObservableCollection(Of BoundAction)
    ''' <summary>
    ''' Gets a collection of bound actions
    ''' </summary>
    Public ReadOnly Property Actions As TypedObservableCollection(Of BoundAction)
        Get
            Return _Actions
        End Get
    End Property

    Private Sub Actions_ItemAdded(ByVal sender As Object, ByVal e As ItemEventArgs(Of BoundAction)) Handles _Actions.ItemAdded
        ' This subscription is the only link between an action and this configuration's
        ' PublicAction.
        AddHandler e.Item.PublicAction, AddressOf Action_PublicAction
    End Sub

    Private Sub Actions_ItemRemoved(ByVal sender As Object, ByVal e As ItemEventArgs(Of BoundAction)) Handles _Actions.ItemRemoved
        ' Detaching on removal stops a removed action from still raising this configuration's
        ' PublicAction, and drops the delegate that pointed back at this configuration.
        RemoveHandler e.Item.PublicAction, AddressOf Action_PublicAction
    End Sub

    Private Sub Action_PublicAction(ByVal sender As Object, ByVal e As KeyBindingPublicActionEventArgs)
        OnPublicAction(e)
    End Sub

    ''' <summary>
    ''' Clones this configuration
    ''' </summary>
    ''' <returns>The clone</returns>
    Public Function Clone() As KeyBindingConfiguration
        Dim NewConfiguration As New KeyBindingConfiguration
        NewConfiguration.Name = Me.Name
        ' Each action is cloned through its own Clone, so the copy shares no BoundAction instances
        ' with the original; subscribers to this configuration's PublicAction are not carried
        ' over.
        NewConfiguration.Actions.AddRange(Me.Actions.Select(Function(a) a.Clone))
        Return NewConfiguration
    End Function
End Class
End Namespace
