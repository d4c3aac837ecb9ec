''' <summary>
''' Event data carrying one item of type T, set once in the constructor and exposed read-only.
''' </summary>
Public Class ItemEventArgs(Of T)
    Inherits System.EventArgs

    Private _Item As T
    Public ReadOnly Property Item As T
        Get
            Return Me._Item
        End Get
    End Property

    Public Sub New(ByVal NewItem As T)
        Me._Item = NewItem
    End Sub

End Class
