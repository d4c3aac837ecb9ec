''' <summary>
''' Stellt einen Wrapper für Threads dar, welcher alle extern auftauchenden Exceptions fängt und einen Fehlerdialog anzeigt.
''' </summary>
''' <remarks>
''' Wenn die Instanz dafür eine Exception fängt, welcher in einem Event auftritt, wird er im Rahmen einer MaskingException hochgeleitet.
''' </remarks>
Public Class GuardedThread

    ''' <summary>
    ''' Read once when the type initialises, so attaching a debugger later does not change it.
    ''' </summary>
    Private Shared _DefaultDoCatch As Boolean = Not System.Diagnostics.Debugger.IsAttached
    ''' <summary>
    ''' Liefert oder legt den Standardwert für DoCatch fest. Wenn das Programm im Debugger läuft, ist der Standardwert False, ansonsten True.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property DefaultDoCatch As Boolean
        Get
            Return _DefaultDoCatch
        End Get
        Set(ByVal value As Boolean)
            _DefaultDoCatch = value
        End Set
    End Property

    Private _InternalThread As System.Threading.Thread
    ''' <summary>
    ''' Liefert eine Instanz eines Threads, welche für die Abarbeitung verwendet wird.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property InternalThread As System.Threading.Thread
        Get
            Return Me._InternalThread
        End Get
    End Property

    ''' <summary>
    ''' Copied at construction. Changing DefaultDoCatch later affects only new instances.
    ''' </summary>
    Private _DoCatch As Boolean = DefaultDoCatch
    Public Property DoCatch As Boolean
        Get
            Return Me._DoCatch
        End Get
        Set(ByVal value As Boolean)
            Me._DoCatch = value
        End Set
    End Property

    Private ExecutionMethod As System.Action
    ''' <summary>
    ''' Initialisiert eine neue Instanz von GuardedThread.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal NewExecutionMethod As System.Action)
        ' The thread is created but not started. Start it through InternalThread.
        Me._InternalThread = New System.Threading.Thread(AddressOf Me.Execute)
        Me.ExecutionMethod = NewExecutionMethod
    End Sub

    Private Sub Execute()
        Try
            Me.ExecutionMethod.Invoke()
        Catch ex As System.Exception When Me._DoCatch
            Dim mex As New MaskingException(ex)
            ' Continue and any other result let the thread end normally. Only ExitApplication
            ' rethrows the wrapped exception.
            Select Case Helpers.ShowThreadExceptionDialog(mex)
                Case Helpers.ThreadExceptionDialogResult.Continue
                    ' OK, mach einfach so weiter.
                Case Helpers.ThreadExceptionDialogResult.ExitApplication
                    ' Der jenige will echt, dass der Thread geht, also los.
                    Throw mex
            End Select
        End Try
    End Sub

End Class
