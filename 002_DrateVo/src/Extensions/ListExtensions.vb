' Extension methods for arrays, sequences, lists, dictionaries and strings, covering copying,
' eager projection, index searches, permutations, slicing, consecutive grouping, reduction,
' deduplication, list synchronization and substring helpers. Overload families mostly forward to
' one worker: the string and sequence AllIndicesOf variants end in the array matcher, the
' Synchronize variants end in the two-type version, and every Slice* method goes through the
' private Slice function. Slicing returns a SliceEnumerable that creates a fresh SliceEnumerator
' per enumeration, and that enumerator pulls source items on demand. OrderedGroupBy and
' SequenceInfo build their enumerators from lambdas whose captured locals hold the per-enumeration
' state, yielding ListGrouping and SequenceInfoItem objects.
Imports System.Runtime.CompilerServices
Imports System.Collections.ObjectModel

Namespace Extensions
    Public Module ListExtensions

        ''' <summary>
        ''' Overwrites Target in place starting at TargetIndex instead of shifting items, so Target
        ''' keeps its length; e.g. Target {1,2,3,4}, Other {9,9}, TargetIndex 1 gives {1,9,9,4}.
        ''' Array.Copy throws if Other does not fit from TargetIndex onward.
        ''' </summary>
        <Extension>
        Public Sub Insert(Of T)(Target() As T, Other() As T, TargetIndex As Integer)
            Array.Copy(Other, 0, Target, TargetIndex, Other.Length)
        End Sub

        ''' <summary>
        ''' Sorts the given array itself, so every holder of this array sees the new order; the
        ''' order is whatever LogicSortComparer.Default defines.
        ''' </summary>
        <Extension>
        Public Sub SortLogically(Target() As String)
            Array.Sort(Of String)(Target, LogicSortComparer.Default)
        End Sub

        ''' <summary>
        ''' Eager projection into a new array of the same length: the selector runs once per
        ''' element, in index order, during this call rather than on later enumeration. An empty
        ''' array gives an empty result.
        ''' </summary>
        <Extension>
        Public Function [Select](Of TIn, TOut)(Target() As TIn, Selector As Func(Of TIn, TOut)) As TOut()
            Dim Ergebnis(Target.Length - 1) As TOut
            For i As Integer = 0 To Target.Length - 1
                Ergebnis(i) = Selector(Target(i))
            Next
            Return Ergebnis
        End Function

        ''' <summary>
        ''' Same eager projection, but the selector also receives each element's zero-based array
        ''' index.
        ''' </summary>
        <Extension>
        Public Function [Select](Of TIn, TOut)(Target() As TIn, Selector As Func(Of TIn, Integer, TOut)) As TOut()
            Dim Ergebnis(Target.Length - 1) As TOut
            For i As Integer = 0 To Target.Length - 1
                Ergebnis(i) = Selector(Target(i), i)
            Next
            Return Ergebnis
        End Function

        ''' <summary>
        ''' Builds every ordering of the items round by round: it starts from one single-item list
        ''' per item, and each round extends every partial list with each item it does not yet
        ''' contain. Whether an item is already used is decided by List.Contains, so an item equal
        ''' to one already present counts as used. An empty input returns an empty list.
        ''' </summary>
        <Extension>
        Public Function Permutate(Of T)(Target As IEnumerable(Of T)) As List(Of List(Of T))
            Dim TargetList As List(Of T) = Target.ToList

            Dim Count As Integer = TargetList.Count

            Dim Results As New List(Of List(Of T))

            ' Round zero: one single-item list per position, in source order.
            Dim Possibilities As New List(Of List(Of T))(Count)

            For i As Integer = 0 To Count - 1
                Possibilities.Add(New List(Of T)(New T() {TargetList(i)}))
            Next

            Dim PossibilitiesCount As Integer = Count

            ' After round i every list holds i + 1 items, so Count - 1 rounds yield full-length
            ' orderings; for {a,b,c} the list counts go 3, then 6, then 6.
            For i As Integer = 1 To Count - 1
                ' Each list of length i can be extended by Count - i unused items, so the capacity
                ' is exact for distinct items; for three items round 1 reserves 3 * 2 = 6 and
                ' round 2 reserves 6 * 1 = 6.
                Results = New List(Of List(Of T))(PossibilitiesCount * (Count - i))
                For j = 0 To Possibilities.Count - 1
                    For Each X In TargetList
                        If Not Possibilities(j).Contains(X) Then
                            ' Copies the partial list before appending, so each extension is an
                            ' independent list and sibling branches do not share storage.
                            Dim NewItemList As New List(Of T)(Possibilities(j))
                            NewItemList.Add(X)
                            Results.Add(NewItemList)
                        End If
                    Next
                Next
                ' This round's results become the input of the next round.
                Possibilities = Results
                PossibilitiesCount = Possibilities.Count
            Next

            ' With a single item no round runs, and its one-item list is the only ordering.
            Return Possibilities
        End Function

        ''' <summary>
        ''' Copies Length items from StartIndex into a new array, so later changes to either array
        ''' do not affect the other. Array.Copy throws if the range runs past the end of Target; a
        ''' Length of 0 gives an empty array.
        ''' </summary>
        <Extension>
        Public Function SubSequence(Of T)(Target() As T, StartIndex As Integer, Length As Integer) As T()
            Dim Ergebnis(Length - 1) As T
            Array.Copy(Target, StartIndex, Ergebnis, 0, Length)
            Return Ergebnis
        End Function
        ''' <summary>
        ''' Lazy counterpart for any sequence: nothing is read until enumeration, and a range past
        ''' the end yields only the items that exist instead of throwing. Skip is left out when
        ''' StartIndex is 0.
        ''' </summary>
        <Extension>
        Public Function SubSequence(Of T)(Target As IEnumerable(Of T), StartIndex As Integer, Length As Integer) As IEnumerable(Of T)
            If StartIndex = 0 Then
                Return Target.Take(Length)
            Else
                Return Target.Skip(StartIndex).Take(Length)
            End If
        End Function

        ''' <summary>
        ''' Index starts at StartIndex, so both the index handed to Predicate and the returned value
        ''' are positions in the whole sequence, not offsets into the skipped remainder; e.g. with
        ''' StartIndex 2, a match on the third visited item returns 4. Returns -1 when nothing
        ''' matches.
        ''' </summary>
        <Extension>
        Public Function IndexOfFirst(Of T)(Target As IEnumerable(Of T), Predicate As Func(Of T, Integer, Boolean), Optional StartIndex As Integer = 0) As Integer
            Dim Index As Integer = StartIndex
            For Each Item In If(StartIndex = 0, Target, Target.Skip(StartIndex))
                If Predicate(Item, Index) Then Return Index
                Index += 1
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Same search as the overload above, but the predicate sees only the item; the result is
        ''' still a position in the whole sequence.
        ''' </summary>
        <Extension>
        Public Function IndexOfFirst(Of T)(Target As IEnumerable(Of T), Predicate As Func(Of T, Boolean), Optional StartIndex As Integer = 0) As Integer
            Dim Index As Integer = StartIndex
            For Each Item In If(StartIndex = 0, Target, Target.Skip(StartIndex))
                If Predicate(Item) Then Return Index
                Index += 1
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Calls Equals on each element, so elements must not be Nothing; returns the zero-based
        ''' position of the first equal element, or -1.
        ''' </summary>
        <Extension>
        Public Function FirstIndexOfItem(Of T As IEquatable(Of T))(Target As IEnumerable(Of T), Item As T) As Integer
            Dim Index As Integer = 0
            For Each Element In Target
                If Element.Equals(Item) Then Return Index
                Index += 1
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Comparator receives the sequence element first and the searched item second; returns -1
        ''' when it never returns True.
        ''' </summary>
        <Extension>
        Public Function FirstIndexOfItem(Of T)(Target As IEnumerable(Of T), Item As T, Comparator As Func(Of T, T, Boolean)) As Integer
            Dim Index As Integer = 0
            For Each Element In Target
                If Comparator(Element, Item) Then Return Index
                Index += 1
            Next
            Return -1
        End Function

        ''' <summary>
        ''' The overloads without a StartIndex begin at 0, and those without a StringComparison use
        ''' CurrentCulture.
        ''' </summary>
        <Extension>
        Public Function AllIndicesOf(Target As String, SubString As String) As IEnumerable(Of Integer)
            Return AllIndicesOf(Target, SubString, 0, StringComparison.CurrentCulture)
        End Function

        <Extension>
        Public Function AllIndicesOf(Target As String, SubString As String, Comparison As StringComparison) As IEnumerable(Of Integer)
            Return AllIndicesOf(Target, SubString, 0, Comparison)
        End Function

        <Extension>
        Public Function AllIndicesOf(Target As String, SubString As String, StartIndex As Integer) As IEnumerable(Of Integer)
            Return AllIndicesOf(Target, SubString, StartIndex, StringComparison.CurrentCulture)
        End Function

        ''' <summary>
        ''' Eagerly collects the start positions of all matches. Each new search begins one
        ''' character after the previous match rather than after its end, so overlapping matches are
        ''' reported; e.g. "aaa" with "aa" gives 0 and 1.
        ''' </summary>
        <Extension>
        Public Function AllIndicesOf(Target As String, SubString As String, StartIndex As Integer, Comparison As StringComparison) As IEnumerable(Of Integer)
            Dim Ergebnis As New List(Of Integer)
            Dim NewIndex As Integer = Target.IndexOf(SubString, StartIndex, Comparison)
            While NewIndex <> -1
                Ergebnis.Add(NewIndex)
                NewIndex = Target.IndexOf(SubString, NewIndex + 1, Comparison)
            End While
            Return Ergebnis
        End Function

        ''' <summary>
        ''' The sequence overloads copy both inputs into arrays so the matcher can index them
        ''' directly; both inputs are enumerated once here.
        ''' </summary>
        <Extension>
        Public Function AllIndicesOf(Of T)(Target As IEnumerable(Of T), SubSequence As IEnumerable(Of T)) As IEnumerable(Of Integer)
            Return AllIndicesOf(Of T)(Target.ToArray, SubSequence.ToArray, 0)
        End Function

        <Extension>
        Public Function AllIndicesOf(Of T)(Target As IEnumerable(Of T), SubSequence As IEnumerable(Of T), StartIndex As Integer) As IEnumerable(Of Integer)
            Return AllIndicesOf(Of T)(Target.ToArray, SubSequence.ToArray, StartIndex)
        End Function

        <Extension>
        Public Function AllIndicesOf(Of T)(Target() As T, SubSequence() As T) As IEnumerable(Of Integer)
            Return AllIndicesOf(Of T)(Target, SubSequence, 0)
        End Function

        ''' <summary>
        ''' Naive sliding comparison: every start position from StartIndex (negative values clamped
        ''' to 0) up to the last position where SubSequence still fits is tested element by element
        ''' with Object.Equals, which also treats two Nothing values as equal. Overlapping matches
        ''' are reported; e.g. {1,2,1,2,1} with {1,2,1} gives 0 and 2. An empty SubSequence matches
        ''' at every position from StartIndex to Target.Length, and a SubSequence longer than Target
        ''' gives no matches.
        ''' </summary>
        <Extension>
        Public Function AllIndicesOf(Of T)(Target() As T, SubSequence() As T, StartIndex As Integer) As IEnumerable(Of Integer)
            Dim Ergebnis As New List(Of Integer)
            If SubSequence.Length <= Target.Length Then
                For i As Integer = Math.Max(StartIndex, 0) To Target.Length - SubSequence.Length
                    Dim gleich As Boolean = True
                    For j As Integer = 0 To SubSequence.Length - 1
                        If Not Object.Equals(Target(i + j), SubSequence(j)) Then
                            gleich = False
                            Exit For
                        End If
                    Next
                    If gleich Then Ergebnis.Add(i)
                Next
            End If
            Return Ergebnis
        End Function

        ''' <summary>
        ''' Chains the inner sequences with lazy Concat calls. The outer sequence is walked now, but
        ''' the inner sequences are only read when the result is enumerated. An empty outer sequence
        ''' gives an empty array.
        ''' </summary>
        <Extension>
        Public Function ConcatAll(Of T)(Target As IEnumerable(Of IEnumerable(Of T))) As IEnumerable(Of T)
            Using Enumerator = Target.GetEnumerator
                If Not Enumerator.MoveNext Then Return {}

                Dim TempResult As IEnumerable(Of T) = Enumerator.Current
                While Enumerator.MoveNext
                    TempResult = TempResult.Concat(Enumerator.Current)
                End While
                Return TempResult
            End Using
        End Function

        ''' <summary>
        ''' Lazy: the item is yielded first, followed by Target's items.
        ''' </summary>
        <Extension>
        Public Function Prepend(Of T)(Target As IEnumerable(Of T), Item As T) As IEnumerable(Of T)
            Return {Item}.Concat(Target)
        End Function

        ''' <summary>
        ''' Lazy: Target's items are yielded first, followed by the single item.
        ''' </summary>
        <Extension>
        Public Function Append(Of T)(Target As IEnumerable(Of T), Item As T) As IEnumerable(Of T)
            Return Target.Concat({Item})
        End Function

        ''' <summary>
        ''' Works like String.Join for sequences: Concatenator goes between consecutive parts, never
        ''' before the first or after the last; e.g. {{1,2},{3},{4}} with {0} yields 1,2,0,3,0,4.
        ''' The same Concatenator instance is reused for every gap, and the parts themselves are
        ''' read lazily.
        ''' </summary>
        <Extension>
        Public Function Join(Of T)(Target As IEnumerable(Of IEnumerable(Of T)), Concatenator As IEnumerable(Of T)) As IEnumerable(Of T)
            If Target Is Nothing Then Throw New ArgumentNullException("Target", "Die Auflistung darf nicht Nothing sein.")
            If Concatenator Is Nothing Then Throw New ArgumentNullException("Concatenator", "Concatenator darf nicht Nothing sein.")
            ' Count walks the outer sequence once, and the enumerator below walks it again, so the
            ' outer sequence must be re-enumerable.
            Select Case Target.Count
                Case 0
                    Return {}
                Case 1
                    ' A single part is returned as the same sequence object, without copying or
                    ' wrapping it.
                    Return Target.ElementAtOrDefault(0)
                Case Else
                    Dim Res As IEnumerable(Of T) = Nothing
                    Using E = Target.GetEnumerator
                        While E.MoveNext
                            Dim C As IEnumerable(Of T) = E.Current
                            If Res Is Nothing Then
                                Res = C
                            Else
                                Res = Res.Concat(Concatenator.Concat(C))
                            End If
                        End While
                    End Using
                    Return Res
            End Select
        End Function

        ''' <summary>
        ''' Splits into consecutive slices of SliceSize items, left-aligned; a shorter last slice is
        ''' kept unless SkipRemainder is set. E.g. 7 items in size 3 give [3][3][1], or [3][3] with
        ''' SkipRemainder.
        ''' </summary>
        <Extension>
        Public Function SliceToSize(Of T)(Target As IEnumerable(Of T), SliceSize As Integer) As IEnumerable(Of List(Of T))
            Return Slice(Of T)(Target, True, SliceSize, False, False)
        End Function


        <Extension>
        Public Function SliceToSize(Of T)(Target As IEnumerable(Of T), SliceSize As Integer, SkipRemainder As Boolean) As IEnumerable(Of List(Of T))
            Return Slice(Of T)(Target, True, SliceSize, SkipRemainder, False)
        End Function

        ''' <summary>
        ''' Right-aligned slicing puts the short slice first; e.g. 7 items in size 3 give [1][3][3],
        ''' and with SkipRemainder the first item is dropped, leaving [3][3] from items 2 to 7.
        ''' </summary>
        <Extension>
        Public Function SliceToSizeRightAligned(Of T)(Target As IEnumerable(Of T), SliceSize As Integer) As IEnumerable(Of List(Of T))
            Return Slice(Of T)(Target, True, SliceSize, False, True)
        End Function


        <Extension>
        Public Function SliceToSizeRightAligned(Of T)(Target As IEnumerable(Of T), SliceSize As Integer, SkipRemainder As Boolean) As IEnumerable(Of List(Of T))
            Return Slice(Of T)(Target, True, SliceSize, SkipRemainder, True)
        End Function

        ''' <summary>
        ''' The slice size is the item count divided by NumberOfSlices (integer division), with the
        ''' remainder placed at the front. E.g. 10 items into 3 slices use size 3 and remainder 1,
        ''' giving [1][3][3][3], so the result has one slice more than requested unless
        ''' SkipRemainder drops the leading item.
        ''' </summary>
        <Extension>
        Public Function SliceToCount(Of T)(Target As IEnumerable(Of T), NumberOfSlices As Integer, SkipRemainder As Boolean) As IEnumerable(Of List(Of T))
            Return Slice(Of T)(Target, False, NumberOfSlices, SkipRemainder, False)
        End Function

        ''' <summary>
        ''' SliceSizeOrSliceCount means a size when ToSize is True and a count otherwise; the range
        ''' check runs before the Nothing check, so an invalid size or count throws even for a
        ''' Nothing Target.
        ''' </summary>
        Private Function Slice(Of T)(Target As IEnumerable(Of T), ToSize As Boolean, SliceSizeOrSliceCount As Integer, SkipRemainder As Boolean, RightAligned As Boolean) As IEnumerable(Of List(Of T))
            If SliceSizeOrSliceCount < 1 Then
                If ToSize Then
                    Throw New ArgumentOutOfRangeException("SliceSize", SliceSizeOrSliceCount, "SliceSize muss größer als 0 sein")
                Else
                    Throw New ArgumentOutOfRangeException("SliceCount", SliceSizeOrSliceCount, "SliceCount muss größer als 0 sein")
                End If
            End If
            ' A Nothing source yields no slices rather than throwing.
            If Target Is Nothing Then Return Enumerable.Empty(Of List(Of T))()

            If ToSize Then
                Return New SliceEnumerable(Of T)(Target, SliceSizeOrSliceCount, SkipRemainder, RightAligned)
            Else
                ' Slicing by count needs the total length up front, so the source is materialized
                ' once here.
                Dim TargetList As List(Of T) = Target.ToList
                If TargetList.Count = 0 Then Return Enumerable.Empty(Of List(Of T))()
                ' When more slices are requested than there are items, the size computed below
                ' would be 0, so either nothing or the whole list as one slice is returned
                ' instead.
                If SliceSizeOrSliceCount > TargetList.Count Then
                    If SkipRemainder Then
                        Return Enumerable.Empty(Of List(Of T))()
                    Else
                        Return {TargetList}
                    End If
                End If
                Return New SliceEnumerable(Of T)(TargetList, TargetList.Count \ SliceSizeOrSliceCount, SkipRemainder, True)
            End If
        End Function

        ''' <summary>
        ''' Holds only the slicing parameters; each GetEnumerator call creates a new
        ''' SliceEnumerator, so the result can be enumerated more than once and re-reads the source
        ''' each time.
        ''' </summary>
        Private Class SliceEnumerable(Of T)
            Implements IEnumerable(Of List(Of T))

            Private Items As IEnumerable(Of T)
            Private SliceSize As Integer
            Private SkipRemainder As Boolean
            Private RightAlign As Boolean

            Public Sub New(NewItems As IEnumerable(Of T), NewSliceSize As Integer, NewSkipRemainder As Boolean, NewRightAlign As Boolean)
                Items = NewItems
                SliceSize = NewSliceSize
                SkipRemainder = NewSkipRemainder
                RightAlign = NewRightAlign
            End Sub

            Public Function GetEnumerator() As IEnumerator(Of List(Of T)) Implements IEnumerable(Of List(Of T)).GetEnumerator
                Return New SliceEnumerator(Of T)(Items, SliceSize, SkipRemainder, RightAlign)
            End Function

            Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                Return GetEnumerator()
            End Function
        End Class

        ''' <summary>
        ''' Produces one new List per MoveNext by pulling up to ItemsToTake items from the source
        ''' enumerator, so a left-aligned slice can be handed out before the rest of the source has
        ''' been read.
        ''' </summary>
        Private Class SliceEnumerator(Of T)
            Implements IEnumerator(Of List(Of T))

            Private Items As IEnumerable(Of T)
            Private ItemsEnumerator As IEnumerator(Of T)
            ''' <summary>
            ''' Only filled for right alignment, where the remainder must be known before the first
            ''' slice is built.
            ''' </summary>
            Private ItemsLength As Integer
            Private SliceSize As Integer
            Private SkipRemainder As Boolean
            Private RightAlign As Boolean

            ''' <summary>
            ''' Nothing before the first MoveNext and after the end. Right alignment uses this to
            ''' recognize the first call, which is the only call that may produce the short slice.
            ''' </summary>
            Private CurrentSlice As List(Of T) = Nothing

            Public Sub New(NewItems As IEnumerable(Of T), NewSliceSize As Integer, NewSkipRemainder As Boolean, NewRightAlign As Boolean)
                Items = NewItems
                SliceSize = NewSliceSize
                SkipRemainder = NewSkipRemainder
                RightAlign = NewRightAlign
                ItemsEnumerator = Items.GetEnumerator
                ' Count may enumerate the source a second time, apart from ItemsEnumerator, so
                ' right-aligned slicing needs a source that can be read twice.
                If RightAlign Then ItemsLength = Items.Count
            End Sub

            Public ReadOnly Property Current As List(Of T) Implements IEnumerator(Of List(Of T)).Current
                Get
                    ' Dispose clears ItemsEnumerator, so this and MoveNext throw
                    ' ObjectDisposedException afterwards.
                    If ItemsEnumerator Is Nothing Then Throw New ObjectDisposedException(Me.GetType.Name)
                    Return CurrentSlice
                End Get
            End Property

            Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
                Get
                    Return Me.Current
                End Get
            End Property

            ''' <summary>
            ''' Decides how many items to take, reads them and publishes the slice. Only the first
            ''' right-aligned call deviates from SliceSize: it takes the remainder, or skips it when
            ''' SkipRemainder is set.
            ''' </summary>
            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                If ItemsEnumerator Is Nothing Then Throw New ObjectDisposedException(Me.GetType.Name)
                Dim ItemsToTake As Integer
                If RightAlign AndAlso CurrentSlice Is Nothing Then
                    ' The remainder left over by full slices goes to the first slice; e.g. 7 items
                    ' of size 3 give 1.
                    ItemsToTake = ItemsLength Mod SliceSize
                    ' No remainder means the first slice is already full size.
                    If ItemsToTake = 0 Then
                        ItemsToTake = SliceSize
                    ElseIf RightAlign AndAlso SkipRemainder Then
                        ' Reads past the remainder items without keeping them, so the slices that
                        ' follow are all full size.
                        For k = 1 To ItemsToTake
                            If Not ItemsEnumerator.MoveNext Then Exit For
                        Next
                        ItemsToTake = SliceSize
                    End If
                Else
                    ItemsToTake = SliceSize
                End If

                Dim NewSlice As New List(Of T)

                For i = 1 To ItemsToTake
                    If Not ItemsEnumerator.MoveNext Then Exit For
                    NewSlice.Add(ItemsEnumerator.Current)
                Next

                ' Nothing left to read means the end; CurrentSlice returns to Nothing.
                If NewSlice.Count = 0 Then
                    CurrentSlice = Nothing
                    Return False
                ElseIf Not RightAlign AndAlso NewSlice.Count <> SliceSize AndAlso SkipRemainder Then
                    CurrentSlice = Nothing
                    Return False
                Else
                    CurrentSlice = NewSlice
                    Return True
                End If

            End Function

            ''' <summary>
            ''' A SliceEnumerator cannot be rewound; a new enumeration of the SliceEnumerable gives
            ''' a fresh one.
            ''' </summary>
            Public Sub Reset() Implements IEnumerator.Reset
                Throw New NotSupportedException()
            End Sub

#Region "IDisposable Support"
            Private disposedValue As Boolean ' To detect redundant calls

            ' IDisposable
            Protected Overridable Sub Dispose(disposing As Boolean)
                ' The disposedValue guard makes repeated Dispose calls harmless, which matters
                ' because the first call sets ItemsEnumerator to Nothing.
                If Not Me.disposedValue Then
                    If disposing Then
                        Items = Nothing
                        ItemsEnumerator.Dispose()
                        ItemsEnumerator = Nothing
                        SliceSize = 0
                        SkipRemainder = False
                    End If
                End If
                Me.disposedValue = True
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub
#End Region
        End Class

        ''' <summary>
        ''' Adapts the two delegates through DelegateComparison so LINQ Distinct can use them. As
        ''' with any equality comparer, items the comparer treats as equal must get equal hash
        ''' codes, or duplicates can slip through.
        ''' </summary>
        <Extension>
        Public Function Distinct(Of T)(Target As IEnumerable(Of T), Comparer As Func(Of T, T, Boolean), HashCodeFunction As Func(Of T, Integer)) As IEnumerable(Of T)
            Return Target.Distinct(New DelegateComparison(Of T)(Comparer, HashCodeFunction))
        End Function

        ''' <summary>
        ''' Entfernt doppelte Elemente anhand eines Schlüssels. Der Standard-Vergleicher für <typeparamref name="TKey"/> wird verwendet.
        ''' </summary>
        ''' <param name="KeySelector">Die Funktion, welche aus <typeparamref name="TItem"/> das Feld liefert, mittels welchem die Elemente dedupliziert werden.</param>
        <Extension>
        Public Function DistinctBy(Of TItem, TKey)(Target As IEnumerable(Of TItem), KeySelector As Func(Of TItem, TKey)) As IEnumerable(Of TItem)
            'Standardprüfer holen
            Dim Comparer As IEqualityComparer(Of TKey) = EqualityComparer(Of TKey).Default
            ' KeySelector runs again on every hash and equality call rather than once per item, so
            ' it should be cheap and return the same key for the same item; the first item for
            ' each key is the one kept.
            Return Target.Distinct(New DelegateComparison(Of TItem)(Function(left As TItem, right As TItem) As Boolean
                                                                        Return Comparer.Equals(KeySelector(left), KeySelector(right))
                                                                    End Function,
                                                                    Function(item As TItem) As Integer
                                                                        Return Comparer.GetHashCode(KeySelector(item))
                                                                    End Function))
        End Function

#Region "Sortieren"
        <Extension>
        Public Function SortAscending(Of T)(Target As IEnumerable(Of T)) As IEnumerable(Of T)
            ' Lazy, stable ordering using the default comparer of T, so T must be comparable by
            ' that comparer.
            Return Target.OrderBy(Function(i) i)
        End Function

        <Extension>
        Public Function SortDescending(Of T)(Target As IEnumerable(Of T)) As IEnumerable(Of T)
            Return Target.OrderByDescending(Function(i) i)
        End Function

        ''' <summary>
        ''' Unlike the array overload, this copies the items into a new List and sorts that copy,
        ''' leaving the source untouched.
        ''' </summary>
        <Extension>
        Public Function SortLogically(Target As IEnumerable(Of String)) As List(Of String)
            Dim TargetList As List(Of String) = Target.ToList()
#Disable Warning BC42016
            TargetList.Sort(LogicSortComparer.Default)
#Enable Warning BC42016
            Return TargetList
        End Function
#End Region

        ''' <summary>
        ''' Calls Equals on each element, so elements must not be Nothing; the whole sequence is
        ''' always walked.
        ''' </summary>
        <Extension>
        Public Function Count(Of T As IEquatable(Of T))(Target As IEnumerable(Of T), Item As T) As Integer
            Dim Counter As Integer = 0
            For Each Element In Target
                If Element.Equals(Item) Then Counter += 1
            Next
            Return Counter
        End Function

        ''' <summary>
        ''' Comparator receives the element first and the item second, as in the FirstIndexOfItem
        ''' overload.
        ''' </summary>
        <Extension>
        Public Function Count(Of T)(Target As IEnumerable(Of T), Item As T, Comparator As Func(Of T, T, Boolean)) As Integer
            Dim Counter As Integer = 0
            For Each Element In Target
                If Comparator(Element, Item) Then Counter += 1
            Next
            Return Counter
        End Function

        ''' <summary>
        ''' The first element seeds the accumulator, so Reducer runs Count - 1 times; e.g. summing
        ''' {1,2,3} computes (1 + 2) + 3 = 6. A single element is returned without calling Reducer,
        ''' and an empty sequence returns the default value of T.
        ''' </summary>
        <Extension>
        Public Function Reduce(Of T)(Target As IEnumerable(Of T), Reducer As Func(Of T, T, T)) As T
            Using Enumerator = Target.GetEnumerator
                If Enumerator.MoveNext Then
                    Dim Current As T = Enumerator.Current
                    While Enumerator.MoveNext
                        Current = Reducer(Current, Enumerator.Current)
                    End While
                    Return Current
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' The seeded variant calls Reducer once per element and returns InitialValue unchanged for
        ''' an empty sequence.
        ''' </summary>
        <Extension>
        Public Function Reduce(Of TItem, TResult)(Target As IEnumerable(Of TItem), InitialValue As TResult, Reducer As Func(Of TResult, TItem, TResult)) As TResult
            Using Enumerator = Target.GetEnumerator
                Dim Result As TResult = InitialValue
                While Enumerator.MoveNext
                    Result = Reducer(Result, Enumerator.Current)
                End While
                Return Result
            End Using
        End Function

        ''' <summary>
        ''' Except is a set operation, so besides removing the item it also drops duplicates from
        ''' Target; e.g. {1,2,2,3} without 3 gives {1,2}.
        ''' </summary>
        <Extension>
        Public Function ExceptItem(Of T)(Target As IEnumerable(Of T), ExcludedItem As T) As IEnumerable(Of T)
            Return Target.Except(Enumerable.Repeat(ExcludedItem, 1))
        End Function

        <Extension>
        Public Function ExceptItem(Of T)(Target As IEnumerable(Of T), ExcludedItem As T, Comparer As IEqualityComparer(Of T)) As IEnumerable(Of T)
            Return Target.Except(Enumerable.Repeat(ExcludedItem, 1), Comparer)
        End Function

        ''' <summary>
        ''' Unlike GroupBy, only consecutive runs with equal keys form a group, so one key can
        ''' appear in several groups in source order; e.g. keys A,A,B,A give groups A(2), B(1),
        ''' A(1). Groups are built lazily, one per MoveNext.
        ''' </summary>
        <Extension>
        Public Function OrderedGroupBy(Of TItem, TKey)(Target As IEnumerable(Of TItem), KeySelector As Func(Of TItem, TKey)) As IEnumerable(Of ListGrouping(Of TKey, TItem))
            ' A Nothing source gives no groups instead of throwing.
            If Target Is Nothing Then Return Enumerable.Empty(Of ListGrouping(Of TKey, TItem))()
            ' The factory runs once per enumeration, so every enumeration gets its own captured
            ' state and restarts the source.
            Return New DelegateEnumerable(Of ListGrouping(Of TKey, TItem))(Function() As IEnumerator(Of ListGrouping(Of TKey, TItem))
                                                                               'Lokale Variablen deklarieren, auf die aus einem anderen Kontext zugegriffen werden soll
                                                                               Dim CurrentGroup As ListGrouping(Of TKey, TItem) = Nothing
                                                                               Dim CurrentKey As TKey 'Der Key der aktuellen Gruppe
                                                                               Dim Enumerator As IEnumerator(Of TItem) = Nothing
                                                                               ' When the key changes, the item that ended a group
                                                                               ' has already been read from the source; it is
                                                                               ' parked here with its key and opens the next group.
                                                                               Dim OverflowItem As TItem
                                                                               Dim OverflowKey As TKey
                                                                               Dim EnumerationEnded As Boolean = False
                                                                               Return New DelegateEnumerator(Of ListGrouping(Of TKey, TItem))(
                                                       Function() As ListGrouping(Of TKey, TItem)
                                                           Return CurrentGroup
                                                       End Function,
                                                       Function() As Boolean
                                                           ' Once the source is exhausted and the last group
                                                           ' has been handed out, every later call returns
                                                           ' False.
                                                           If EnumerationEnded Then Return False
                                                           ' First call: start the source. An empty source
                                                           ' yields no groups.
                                                           If Enumerator Is Nothing Then
                                                               Enumerator = Target.GetEnumerator
                                                               If Not Enumerator.MoveNext Then Return False
                                                               Dim CurrentItem As TItem = Enumerator.Current
                                                               CurrentKey = KeySelector(CurrentItem)
                                                               CurrentGroup = New ListGrouping(Of TKey, TItem)(CurrentKey, New List(Of TItem))
                                                               CurrentGroup.Items.Add(CurrentItem)
                                                           Else
                                                               'Hier steht noch ein Element zum Hinzufügen an
                                                               CurrentKey = OverflowKey
                                                               ' Every group gets its own new List, so groups
                                                               ' handed out earlier are not changed by later
                                                               ' reading.
                                                               CurrentGroup = New ListGrouping(Of TKey, TItem)(CurrentKey, New List(Of TItem))
                                                               CurrentGroup.Items.Add(OverflowItem)
                                                           End If
                                                           While Enumerator.MoveNext
                                                               Dim CurrentItem As TItem = Enumerator.Current
                                                               Dim NewKey As TKey = KeySelector(CurrentItem)
                                                               ' Object.Equals also handles Nothing keys and uses
                                                               ' any overridden Equals on the key type.
                                                               If Object.Equals(NewKey, CurrentKey) Then
                                                                   CurrentGroup.Items.Add(CurrentItem)
                                                               Else
                                                                   OverflowItem = CurrentItem
                                                                   OverflowKey = NewKey
                                                                   Return True
                                                               End If
                                                           End While
                                                           ' The last group is returned with True here, and the
                                                           ' flag ends the enumeration on the next call.
                                                           EnumerationEnded = True
                                                           Return CurrentGroup.Items.Count <> 0
                                                       End Function,
                                                       Sub()
                                                           ' Only dispose the source if enumeration actually
                                                           ' started.
                                                           If Enumerator IsNot Nothing Then Enumerator.Dispose()
                                                       End Sub)
                                                                           End Function)
        End Function

        ''' <summary>
        ''' IGrouping implementation whose contents live in a List exposed through Items;
        ''' enumeration walks that same List, so changes made through Items show up in the grouping.
        ''' </summary>
        Public Class ListGrouping(Of TKey, TElement)
            Implements IGrouping(Of TKey, TElement)

            Private _Key As TKey
            Private _Items As List(Of TElement)

            Public ReadOnly Property Key As TKey Implements IGrouping(Of TKey, TElement).Key
                <DebuggerStepThrough>
                Get
                    Return _Key
                End Get
            End Property

            Public ReadOnly Property Items As List(Of TElement)
                <DebuggerStepThrough>
                Get
                    Return _Items
                End Get
            End Property

            Public Sub New(NewKey As TKey, NewItems As List(Of TElement))
                _Key = NewKey
                _Items = NewItems
            End Sub

            Public Function GetEnumerator() As IEnumerator(Of TElement) Implements IGrouping(Of TKey, TElement).GetEnumerator
                Return Items.GetEnumerator
            End Function

            Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                Return Items.GetEnumerator
            End Function
        End Class

#Region "SequenceInfo"

        ''' <summary>
        ''' Wraps each element in a SequenceInfoItem flagged as first and/or last by reading one
        ''' element ahead, so IsLast is already correct when the item is handed out.
        ''' </summary>
        <Extension>
        Public Function SequenceInfo(Of T)(Target As IEnumerable(Of T)) As IEnumerable(Of SequenceInfoItem(Of T))
            Return New DelegateEnumerable(Of SequenceInfoItem(Of T))(Function() As IEnumerator(Of SequenceInfoItem(Of T))
                                                                         ' The source is opened and advanced as soon as
                                                                         ' GetEnumerator is called, not on the first
                                                                         ' MoveNext.
                                                                         Dim E As IEnumerator(Of T) = Target.GetEnumerator
                                                                         ' An empty source gives an enumerator with no items.
                                                                         If Not E.MoveNext Then Return New EmptyEnumerator(Of SequenceInfoItem(Of T))
                                                                         Dim NotEmptyOrEndNotReached As Boolean = True
                                                                         Dim CurrentItem As SequenceInfoItem(Of T) = Nothing
                                                                         Return New DelegateEnumerator(Of SequenceInfoItem(Of T))(Function() As SequenceInfoItem(Of T)
                                                                                                                                      'Aktuelles Element weitergeben
                                                                                                                                      Return CurrentItem
                                                                                                                                  End Function,
                                                                                                                             Function() As Boolean
                                                                                                                                 ' False once the look-ahead has found the end.
                                                                                                                                 If Not NotEmptyOrEndNotReached Then Return False
                                                                                                                                 ' IsFirst is True only for the item created while
                                                                                                                                 ' CurrentItem is still Nothing, which is the first
                                                                                                                                 ' one.
                                                                                                                                 CurrentItem = New SequenceInfoItem(Of T)(E.Current) With {.IsFirst = CurrentItem Is Nothing}

                                                                                                                                 ' Looks ahead now, so a failed MoveNext marks the
                                                                                                                                 ' item just created as the last one; a single
                                                                                                                                 ' element is therefore both first and last.
                                                                                                                                 NotEmptyOrEndNotReached = E.MoveNext
                                                                                                                                 If Not NotEmptyOrEndNotReached Then CurrentItem.IsLast = True
                                                                                                                                 Return True
                                                                                                                             End Function,
                                                                                                                             Sub()
                                                                                                                                 E.Dispose()
                                                                                                                             End Sub)
                                                                     End Function)
        End Function

        ''' <summary>
        ''' Pairs a value with its position flags. IsFirst and IsLast are writable because
        ''' SequenceInfo sets IsLast only after creating the item.
        ''' </summary>
        Public Class SequenceInfoItem(Of T)
            Private _Value As T

            Public ReadOnly Property Value As T
                <DebuggerStepThrough>
                Get
                    Return _Value
                End Get
            End Property
            Public Property IsFirst As Boolean = False
            Public Property IsLast As Boolean = False

            Public Sub New(NewValue As T)
                _Value = NewValue
            End Sub

            Public Overrides Function ToString() As String
                ' E.g. a single element 5 prints "First Last 5", and a Nothing value prints
                ' "null".
                Return $"{If(IsFirst, "First ", "")}{If(IsLast, "Last ", "")}{If(Value Is Nothing, "null", Value.ToString)}"
            End Function
        End Class

#End Region

        ''' <summary>
        ''' Adds items one at a time, so the ObservableCollection raises a separate change
        ''' notification for each item.
        ''' </summary>
        <Extension>
        Public Sub AddRange(Of T)(Target As ObservableCollection(Of T), Items As IEnumerable(Of T))
            For Each N In Items
                Target.Add(N)
            Next
        End Sub

        ''' <summary>
        ''' Uses Object.Equals and the identity selector, so items are matched by equality and
        ''' inserted unchanged.
        ''' </summary>
        <Extension> Public Sub Synchronize(Of T)(Target As IList(Of T), Items As IEnumerable(Of T), Optional Disposer As Action(Of T) = Nothing)
            Synchronize(Of T, T)(Target, Items, AddressOf Object.Equals,
                                 Function(i) i,
                                 Disposer)
        End Sub

        <Extension> Public Sub Synchronize(Of T)(Target As IList(Of T), Items As IEnumerable(Of T), EqualityComparer As Func(Of T, T, Boolean), Optional Disposer As Action(Of T) = Nothing)
            Synchronize(Of T, T)(Target, Items, EqualityComparer, Function(i) i, Disposer)
        End Sub

        ''' <summary>
        ''' Makes Target contain the same items as Items without replacing the list. Entries with no
        ''' match in Items are removed, with Disposer called before each removal. Unmatched source
        ''' items are then appended at the end in source order. Entries that are kept stay where
        ''' they are and are not reordered to match Items; e.g. Target {1,2,3} with Items {3,4}
        ''' becomes {3,4}.
        ''' </summary>
        <Extension>
        Public Sub Synchronize(Of TTarget, TSource)(Target As IList(Of TTarget), Items As IEnumerable(Of TSource), EqualityComparer As Func(Of TTarget, TSource, Boolean), InsertSelector As Func(Of TSource, TTarget), Optional Disposer As Action(Of TTarget) = Nothing)
            If Target Is Nothing Then Throw New ArgumentNullException(NameOf(Target))
            If Items Is Nothing Then Throw New ArgumentNullException(NameOf(Items))
            If EqualityComparer Is Nothing Then Throw New ArgumentNullException(NameOf(EqualityComparer))
            If InsertSelector Is Nothing Then Throw New ArgumentNullException(NameOf(InsertSelector))

            ' Walks backwards so RemoveAt never shifts entries that have not been visited yet.
            For i = Target.Count - 1 To 0 Step -1
                Dim CurrentItem As TTarget = Target(i)
                ' Items is enumerated once per Target entry here and again below, so it must be
                ' re-enumerable, and the cost grows with the product of both sizes.
                If Not Items.Any(Function(j) EqualityComparer(CurrentItem, j)) Then
                    Disposer?.Invoke(CurrentItem)
                    Target.RemoveAt(i)
                End If
            Next

            For Each NewItem In Items
                ' Target already includes items added earlier in this loop, so a later source item
                ' matching one of them is not added again.
                If Not Target.Any(Function(j) EqualityComparer(j, NewItem)) Then Target.Add(InsertSelector(NewItem))
            Next
        End Sub

        ''' <summary>
        ''' Stops at the first True; an empty sequence gives False.
        ''' </summary>
        <Extension>
        Public Function Any(Target As IEnumerable(Of Boolean)) As Boolean
            For Each Cand In Target
                If Cand Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Stops at the first False; an empty sequence gives True.
        ''' </summary>
        <Extension>
        Public Function All(Target As IEnumerable(Of Boolean)) As Boolean
            For Each Cand In Target
                If Not Cand Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' A missing key is filled with a newly constructed value, which is stored and returned; an
        ''' existing value is returned as it is.
        ''' </summary>
        <Extension>
        Public Function GetOrNew(Of TKey, TValue As New)(Target As Dictionary(Of TKey, TValue), Key As TKey) As TValue
            Dim Wert As TValue = Nothing
            If Not Target.TryGetValue(Key, Wert) Then
                Wert = New TValue
                Target.Add(Key, Wert)
            End If
            Return Wert
        End Function

        ''' <summary>
        ''' The constructor delegate is called only when the key is missing, and its result is
        ''' stored before being returned.
        ''' </summary>
        <Extension>
        Public Function GetOrNew(Of TKey, TValue)(Target As Dictionary(Of TKey, TValue), Key As TKey, NewValueConstructor As Func(Of TValue)) As TValue
            Dim Wert As TValue = Nothing
            If Not Target.TryGetValue(Key, Wert) Then
                Wert = NewValueConstructor()
                Target.Add(Key, Wert)
            End If
            Return Wert
        End Function

        ''' <summary>
        ''' Like the overload above, but the factory receives the missing key, so the value can
        ''' depend on it.
        ''' </summary>
        <Extension>
        Public Function GetOrNew(Of TKey, TValue)(Target As Dictionary(Of TKey, TValue), Key As TKey, NewValueGetter As Func(Of TKey, TValue)) As TValue
            Dim Wert As TValue = Nothing
            If Not Target.TryGetValue(Key, Wert) Then
                Wert = NewValueGetter(Key)
                Target.Add(Key, Wert)
            End If
            Return Wert
        End Function

        ''' <summary>
        ''' Position just past the first occurrence, using String.IndexOf with culture-sensitive
        ''' comparison; e.g. "key=value" with "=" gives 3 + 1 = 4. Returns -1 when there is no
        ''' occurrence.
        ''' </summary>
        <Extension>
        Public Function IndexAfter(Target As String, ContainedString As String) As Integer
            Dim Ind As Integer = Target.IndexOf(ContainedString)
            If Ind = -1 Then Return -1
            Return Ind + ContainedString.Length
        End Function

        ''' <summary>
        ''' Everything after the first occurrence; e.g. "a=b" with "=" gives "b". Both a missing
        ''' occurrence and one at the very end give an empty string.
        ''' </summary>
        <Extension>
        Public Function SubstringAfter(Target As String, ContainedString As String) As String
            Dim Start As Integer = IndexAfter(Target, ContainedString)
            If Start = -1 Then Return String.Empty
            If Start >= Target.Length Then Return String.Empty
            Return Target.Substring(Start)
        End Function

        ''' <summary>
        ''' Same start position, but Substring throws if fewer than Length characters follow the
        ''' occurrence.
        ''' </summary>
        <Extension>
        Public Function SubstringAfter(Target As String, ContainedString As String, Length As Integer) As String
            Dim Start As Integer = IndexAfter(Target, ContainedString)
            If Start = -1 Then Return String.Empty
            If Start >= Target.Length Then Return String.Empty
            Return Target.Substring(Start, Length)
        End Function

        ''' <summary>
        ''' Gibt alle Zeichen zwischen <paramref name="StartIndex"/> und <paramref name="EndIndex"/>, beide inklusive, zurück.
        ''' </summary>
        <Extension>
        Public Function SubstringBetween(Target As String, StartIndex As Integer, EndIndex As Integer) As String
            ' Both ends are inclusive, so the length is EndIndex - StartIndex + 1; e.g. "abcdef"
            ' with 1 and 3 gives "bcd". Only EndIndex is checked here, and a negative StartIndex
            ' is rejected by Substring itself.
            If EndIndex >= Target.Length Then Throw New ArgumentOutOfRangeException(NameOf(EndIndex), EndIndex, $"{NameOf(EndIndex)} muss innerhalb des Stings liegen (maximal {Target.Length - 1})")
            If EndIndex < StartIndex Then Throw New ArgumentOutOfRangeException(NameOf(EndIndex), EndIndex, $"{NameOf(EndIndex)} muss größer oder gleich {NameOf(StartIndex)} ({StartIndex}) sein")
            Return Target.Substring(StartIndex, EndIndex - StartIndex + 1)
        End Function
    End Module
End Namespace
