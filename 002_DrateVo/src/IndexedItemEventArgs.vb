''' <summary>
''' Event data carrying an item together with its integer Index, both set once in the constructor
''' and read-only afterwards.
''' </summary>
Public Class IndexedItemEventArgs(Of T)
    Inherits ItemEventArgs(Of T)

    Private _Index As Integer
    Public ReadOnly Property Index As Integer
        Get
            Return Me._Index
        End Get
    End Property

    Public Sub New(ByVal NewItem As T, ByVal NewIndex As Integer)
        MyBase.New(NewItem)
        Me._Index = NewIndex
    End Sub

End Class
