' Defines a button action that starts an external program with configured arguments when the bound
' button is pressed. Its three settings raise change notifications, are copied by Clone, and
' round-trip through XML attributes that the deserializing constructor reads and Serialize writes.
Imports System.Xml.Linq
Imports DrateVo.Extensions

Namespace KeyBinding.Actions.Button
    <KeyBindingActionInputKind(GamepadData.GamepadInputKind.Button)>
    <KeyBinding.Serialization.SerializableThing("RunProgramAction")>
    <ComponentModel.DisplayName("Programm ausführen")>
    Public Class RunProgramAction
        Inherits ButtonKeyBindingActionBase

#Region "Properties"
        ''' <summary>
        ''' A newly constructed action starts with notepad.exe. The deserializing constructor
        ''' replaces it with the FilePath attribute.
        ''' </summary>
        Private _FilePath As String = "notepad.exe"
        ''' <summary>
        ''' Gibt den Pfad des auszuführenden Programms an.
        ''' </summary>
        Public Property FilePath As String
            Get
                Return _FilePath : End Get
            Set(ByVal value As String)
                Me.ExtendedChangeIfDifferent(_FilePath, value, "FilePath")
            End Set
        End Property

        Private _Arguments As String = ""
        ''' <summary>
        ''' Gibt die Argumente an, die dem auszuführenden Programm übergeben werden sollen.
        ''' </summary>
        Public Property Arguments As String
            Get
                Return _Arguments : End Get
            Set(ByVal value As String)
                Me.ExtendedChangeIfDifferent(_Arguments, value, "Arguments")
            End Set
        End Property

        Private _IgnoreNonExistingFilePath As Boolean = False
        Public Property IgnoreNonExistingFilePath As Boolean
            Get
                Return _IgnoreNonExistingFilePath : End Get
            Set(ByVal value As Boolean)
                Me.ExtendedChangeIfDifferent(_IgnoreNonExistingFilePath, value, "IgnoreNonExistingFilePath")
            End Set
        End Property
#End Region

#Region "Overrides"

        ''' <summary>
        ''' Wird ausgelöst, wenn sich der Zustand des an die Aktion gekoppelten Buttons geändert hat.
        ''' </summary>
        ''' <param name="IsButtonDown">True, falls der Button nun gedrückt, False andernfalls</param>
        ''' <param name="SenderGamepad">Der Gamepad, dessen Zustand sich geändert hat</param>
        Protected Overrides Sub OnIsButtonDownChanged(ByVal IsButtonDown As Boolean, ByVal SenderGamepad As GamepadData.Gamepad)
            ' Acts on press only; a release does nothing. Disposing the Process through Using
            ' frees only the local handle, so the started program keeps running. If the file
            ' cannot be started, Start throws out of this handler.
            If IsButtonDown Then
                Using p As New Process
                    p.StartInfo.FileName = Me.FilePath
                    p.StartInfo.Arguments = Me.Arguments
                    p.Start()
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Erstellt einen tiefen Klon dieser Instanz.
        ''' </summary>
        Public Overrides Function Clone() As KeyBindingAction
            ' Copying the three values gives an independent copy, because strings are immutable
            ' and Boolean is a value type.
            Dim Result As New RunProgramAction
            Result.FilePath = Me.FilePath
            Result.Arguments = Me.Arguments
            Result.IgnoreNonExistingFilePath = Me.IgnoreNonExistingFilePath
            Return Result
        End Function
#End Region

#Region "Constructors"
        Sub New()
        End Sub
        ''' <summary>
        ''' Reads the three settings from attributes of the RunProgramAction element that Serialize
        ''' writes, setting them through the properties so change notifications apply.
        ''' </summary>
        Sub New(ByVal Context As KeyBinding.Serialization.DeserializationContext, ByVal Source As XElement)
            Me.FilePath = Source.GetAttributeString("FilePath")
            Me.Arguments = Source.GetAttributeString("Arguments")
            Me.IgnoreNonExistingFilePath = Source.GetAttributeBoolean("IgnoreNonExistingFilePath")
        End Sub
#End Region

#Region "Serialization"
        Public Overrides Function Serialize(ByVal Context As KeyBinding.Serialization.SerializationContext) As System.Xml.Linq.XElement
            ' Writes all three settings as attributes on one element. The XML literal stores the
            ' Boolean as "true" or "false", which GetAttributeBoolean reads back in the
            ' constructor.
            Return <RunProgramAction FilePath=<%= Me.FilePath %> Arguments=<%= Me.Arguments %> IgnoreNonExistingFilePath=<%= Me.IgnoreNonExistingFilePath %>/>
        End Function
#End Region
    End Class
End Namespace
