' Supplies the My namespace members for the WPF application, and is compiled only when _MyType is
' not "Empty". Application casts the current WPF application. Computer, User, Log and Windows each
' come from a lazily filled provider. MyWindows holds one default instance per window type:
' reading a window property creates the window if needed, and writing accepts only Nothing, which
' drops the stored reference so that the next read builds a new window. A thread-static table
' makes a window constructor that reads its own default instance fail instead of recursing.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' Each ThreadSafeObjectProvider creates its object on the first GetInstance call and
        ''' returns that same object to later calls on the same thread; other threads get their own
        ''' object.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        Friend ReadOnly Property Application() As Global.GamepadControl.Application
            Get
                ' CType raises InvalidCastException if the running WPF application is not a
                ' GamepadControl.Application.
                Return CType(Global.System.Windows.Application.Current, Global.GamepadControl.Application)
            End Get
        End Property
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                Return s_Windows.GetInstance()
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows
            Public m_DebugGamepadStatesWindow As Global.GamepadControl.Views.DebugGamepadStatesWindow.DebugGamepadStatesWindow
            Public Property DebugGamepadStatesWindow() As Global.GamepadControl.Views.DebugGamepadStatesWindow.DebugGamepadStatesWindow
                Get
                    ' Storing the result back in the field makes later reads return the same
                    ' window until the setter clears it.
                    Me.m_DebugGamepadStatesWindow = Create__Instance__(Of Global.GamepadControl.Views.DebugGamepadStatesWindow.DebugGamepadStatesWindow)(Me.m_DebugGamepadStatesWindow)
                    Return Me.m_DebugGamepadStatesWindow
                End Get
                Set(value As Global.GamepadControl.Views.DebugGamepadStatesWindow.DebugGamepadStatesWindow)
                    ' Assigning the value already stored, including Nothing when no window exists
                    ' yet, does nothing.
                    If value Is Me.m_DebugGamepadStatesWindow Then Exit Property
                    ' Any other window, even one of the same type, is refused, so the default
                    ' instance can only be cleared and never replaced.
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    ' Only the stored reference is cleared; the window object itself is left as it
                    ' is.
                    Dispose__Instance__(Me.m_DebugGamepadStatesWindow)
                End Set
            End Property
            ''' <summary>
            ''' Follows the same create-on-read and clear-only-on-write pattern as
            ''' DebugGamepadStatesWindow.
            ''' </summary>
            Public m_KeyBindingConfigurationDialog As Global.GamepadControl.Views.KeyBindingConfigurationDialog.KeyBindingConfigurationDialog
            Public Property KeyBindingConfigurationDialog() As Global.GamepadControl.Views.KeyBindingConfigurationDialog.KeyBindingConfigurationDialog
                Get
                    Me.m_KeyBindingConfigurationDialog = Create__Instance__(Of Global.GamepadControl.Views.KeyBindingConfigurationDialog.KeyBindingConfigurationDialog)(Me.m_KeyBindingConfigurationDialog)
                    Return Me.m_KeyBindingConfigurationDialog
                End Get
                Set(value As Global.GamepadControl.Views.KeyBindingConfigurationDialog.KeyBindingConfigurationDialog)
                    If value Is Me.m_KeyBindingConfigurationDialog Then Exit Property
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(Me.m_KeyBindingConfigurationDialog)
                End Set
            End Property
            ''' <summary>
            ''' Follows the same pattern for the main window.
            ''' </summary>
            Public m_MainWindow As Global.GamepadControl.Views.MainWindow.MainWindow
            Public Property MainWindow() As Global.GamepadControl.Views.MainWindow.MainWindow
                Get
                    Me.m_MainWindow = Create__Instance__(Of Global.GamepadControl.Views.MainWindow.MainWindow)(Me.m_MainWindow)
                    Return Me.m_MainWindow
                End Get
                Set(value As Global.GamepadControl.Views.MainWindow.MainWindow)
                    If value Is Me.m_MainWindow Then Exit Property
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(Me.m_MainWindow)
                End Set
            End Property
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                If instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        ' The table is created on the first use on each thread, because a
                        ' thread-static field starts as Nothing on every thread.
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable
                    End If
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        ' The key is removed even when the constructor throws, so a later read can
                        ' try to create the window again.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return instance
                End If
            End Function

            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                ' ByRef lets this clear the caller's field itself rather than a copy of the
                ' reference.
                instance = Nothing
            End Sub

            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Equals, GetHashCode and ToString defer to Object and are only hidden from the
            ''' editor's member lists.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                ' Shadows Object.GetType with a Friend overload that returns the MyWindows type.
                Return GetType(MyWindows)
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' Because the table is thread-static, windows being created on different threads do
            ''' not see each other's entries.
            ''' </summary>
            <Global.System.ThreadStatic()> _
            Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable
        End Class
    End Module
End Namespace

#End If
