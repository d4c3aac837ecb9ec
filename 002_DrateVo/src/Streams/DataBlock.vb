' List-backed store for the items of one block, which DataBuffer fills item by item and then trims
' of its trailing delimiter.
Namespace Streams
    Friend Class DataBlock(Of T)
        Private InnerList As List(Of T)

        Public ReadOnly Property Count As Integer
            <DebuggerStepThrough()>
            Get
                Return InnerList.Count
            End Get
        End Property

        <DebuggerStepThrough()>
        Public Sub New()
            InnerList = New List(Of T)
        End Sub
        <DebuggerStepThrough()>
        Private Sub New(ByVal NewItems As IEnumerable(Of T))
            InnerList = New List(Of T)(NewItems)
        End Sub

        <DebuggerStepThrough()>
        Public Sub Append(ByVal Value As T)
            InnerList.Add(Value)
        End Sub

        <DebuggerStepThrough()>
        Public Function ToArray() As T()
            Return InnerList.ToArray
        End Function

        <DebuggerStepThrough()>
        Public Sub StripAt(ByVal Index As Integer)
            ' Removes all items from Index on, e.g. 5 items and Index 3 keep items 0 to 2; an
            ' Index above Count throws.
            InnerList.RemoveRange(Index, InnerList.Count - Index)
        End Sub

        <DebuggerStepThrough()>
        Public Sub StripEnd(ByVal Count As Integer)
            ' Removes the last Count items, e.g. 6 items with Count 2 keep 4; asking for more than
            ' are held throws.
            InnerList.RemoveRange(InnerList.Count - Count, Count)
        End Sub
    End Class
End Namespace
