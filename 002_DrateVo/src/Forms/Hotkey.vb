' Registers one system-wide hotkey on a hidden native window and raises HotKeyPressed when Windows
' posts WM_HOTKEY to that window. Setting KeyCode removes any current registration before trying
' the new key, so each instance holds at most one hotkey, always under the same fixed id. Dispose
' unregisters the hotkey and then releases the window handle.
Namespace Forms

    Public Class Hotkey
        Inherits System.Windows.Forms.NativeWindow
        Implements System.IDisposable

        Public Shadows Event KeyCodeChanged As KeyCodeChangedEventHandler
        Public Shadows Event HotKeyPressed As HotKeyPressedEventHandler

        Private _KeyCode As System.Windows.Forms.Keys = System.Windows.Forms.Keys.None
        Public Property KeyCode As System.Windows.Forms.Keys
            <System.Diagnostics.DebuggerStepThrough>
            Get
                Return Me._KeyCode
            End Get
            <System.Diagnostics.DebuggerStepThrough>
            Set(ByVal value As System.Windows.Forms.Keys)
                ' If the new key fails to register, the old hotkey is already gone, so KeyCode
                ' ends up None and no event is raised.
                If Me._KeyCode = value Then Exit Property

                If Me.Registered Then Me.Unregister()
                If value = System.Windows.Forms.Keys.None OrElse Me.TryRegister(value) Then RaiseEvent KeyCodeChanged()
            End Set
        End Property

        Private _EnableRaisingEvent As Boolean = True
        Public Property EnableRaisingEvent As Boolean
            Get
                Return Me._EnableRaisingEvent
            End Get
            Set(ByVal value As Boolean)
                Me._EnableRaisingEvent = value
            End Set
        End Property

        <System.Diagnostics.DebuggerStepThrough>
        Public Sub New()
            ' The handle must exist before any registration, because RegisterHotKey binds the
            ' hotkey to this window.
            Me.CreateHandle(New System.Windows.Forms.CreateParams)
        End Sub

        <System.Diagnostics.DebuggerStepThrough>
        Public Sub New(ByVal NewKeyCode As System.Windows.Forms.Keys)
            Me.New
            Me.KeyCode = NewKeyCode
        End Sub

        ''' <summary>
        ''' Only a successful RegisterHotKey sets this, so Unregister runs only while a hotkey is
        ''' live.
        ''' </summary>
        Private Registered As Boolean = False ' Gibt an, ob ein Hotkey registriert ist.

        <System.Diagnostics.DebuggerStepThrough>
        Private Function TryRegister(ByVal NewKeyCode As System.Windows.Forms.Keys) As Boolean
            ' The Keys modifier bits map to RegisterHotKey's Alt (1), Control (2) and Shift (4)
            ' flags, so Control+Shift+F5 gives flags 6.
            Dim m_Flags As Integer = 0
            If NewKeyCode.HasFlag(System.Windows.Forms.Keys.Alt) Then m_Flags = m_Flags Or 1
            If NewKeyCode.HasFlag(System.Windows.Forms.Keys.Control) Then m_Flags = m_Flags Or 2
            If NewKeyCode.HasFlag(System.Windows.Forms.Keys.Shift) Then m_Flags = m_Flags Or 4
            ' The low 16 bits hold the key code without its modifiers, so Control+Shift+F5 passes
            ' only F5.
            If WinApi.HotKeys.RegisterHotKey(Me.Handle, &HB00F, m_Flags, CInt(NewKeyCode) And 65535) Then
                Me._KeyCode = NewKeyCode
                Me.Registered = True
                Return True
            Else
                Return False
            End If
        End Function

        <System.Diagnostics.DebuggerStepThrough>
        Private Sub Unregister()
            Dim result As Boolean = WinApi.HotKeys.UnregisterHotKey(Me.Handle, &HB00F)
            Me._KeyCode = System.Windows.Forms.Keys.None
            Me.Registered = False
        End Sub

#Region "Windows info"
        Public Const Wm_HotKey As Integer = &H312
#End Region

        <System.Diagnostics.DebuggerStepThrough>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            ' Every message, including hotkey messages, still goes on to the base handler.
            If m.Msg = Hotkey.Wm_HotKey AndAlso Me._EnableRaisingEvent Then RaiseEvent HotKeyPressed()
            MyBase.WndProc(m)
        End Sub

        <System.Diagnostics.DebuggerStepThrough>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' ReleaseHandle sets Handle to zero, so a second Dispose call does nothing.
            If Me.Handle <> System.IntPtr.Zero Then
                If Me.Registered Then Me.Unregister()
                Me.ReleaseHandle()
            End If
        End Sub

        Public Delegate Sub KeyCodeChangedEventHandler()
        Public Delegate Sub HotKeyPressedEventHandler()
    End Class

End Namespace
