''' <summary>
''' A typed <see cref="System.WeakReference"/> with <see cref="IsAlive"/> and a typed <see cref="Target"/>.
''' </summary>
Public Class WeakReference(Of T As Class)
    Inherits System.WeakReference

    Public Sub New(NewTarget As T)
        MyBase.New(NewTarget)
    End Sub

    Public Shadows ReadOnly Property Target As T
        Get
            Return DirectCast(MyBase.Target, T)
        End Get
    End Property

End Class
