''' <summary>
''' Creates one T on the first read of Instance and returns that same object afterwards; each closed
''' type keeps its own.
''' </summary>
Public MustInherit Class Singleton(Of T As New)
    Public Shared ReadOnly Property Instance As T
        <DebuggerStepThrough()>
        Get
            If _Instance Is Nothing Then
                _Instance = New T
            End If
            Return _Instance
        End Get
    End Property
    Private Shared _Instance As T

    Protected Sub New()
    End Sub
End Class
