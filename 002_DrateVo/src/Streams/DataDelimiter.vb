' Matches a delimiter sequence one item per TryMatchNext call, comparing through the source's
' CompareData. The enumerator over the delimiter stands on the next expected item and CurrentIndex
' counts matched ones; after a True result the caller must call Reset before matching again, as
' DataBuffer does.
Namespace Streams
    Friend Class DataDelimiter(Of T)
        Public ReadOnly Property MatchedElements As Integer
            <DebuggerStepThrough()>
            Get
                Return CurrentIndex
            End Get
        End Property
        Private CurrentIndex As Integer = 0

        Public ReadOnly Property ItemCount As Integer
            <DebuggerStepThrough()>
            Get
                Return _ItemCount
            End Get
        End Property
        Private _ItemCount As Integer

        <DebuggerStepThrough()>
        Public Sub New(ByVal NewSource As IDataBufferSource(Of T), ByVal NewData As IEnumerable(Of T))
            Source = NewSource
            Data = NewData
            _ItemCount = Data.Count
            DataEnumerator = Data.GetEnumerator

            ' Leaves the enumerator on the first delimiter item, ready for the first comparison.
            If Not DataEnumerator.MoveNext Then Throw New ArgumentException("Der Delimiter muss mindestens ein Element beinhalten.")
        End Sub
        Private Source As IDataBufferSource(Of T)
        Private Data As IEnumerable(Of T)
        Private DataEnumerator As IEnumerator(Of T)

        <DebuggerStepThrough()>
        Public Function TryMatchNext(ByVal Value As T) As Boolean
            If Source.CompareData(DataEnumerator.Current, Value) Then
                'Das aktuelle Element stimmt mit dem übereinstimmt.
                CurrentIndex += 1
                ' True only when no delimiter item is left, e.g. for 13 10 the match of 10 ends
                ' the enumerator.
                Return Not DataEnumerator.MoveNext
            Else
                ' After a partial match the mismatching item may itself begin the delimiter, as the
                ' second 13 in 13 13 10, so it is tested again from the start.
                Dim WasMatching As Boolean = CurrentIndex > 0
                Reset()
                Return WasMatching AndAlso TryMatchNext(Value)
            End If
        End Function
        <DebuggerStepThrough()>
        Public Sub Reset()
            CurrentIndex = 0
            ' Needs an enumerator whose Reset works; the following MoveNext puts it back on the
            ' first item.
            DataEnumerator.Reset()
            DataEnumerator.MoveNext()
        End Sub
    End Class
End Namespace
