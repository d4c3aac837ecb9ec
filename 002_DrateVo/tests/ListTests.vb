Imports DrateVo.Extensions

Public Class ListTests

    <Fact>
    Public Sub SortsInNaturalOrder()
        Dim Names = {"a10", "B2", "a9", "b10"}
        Dim Sorted = Names.AsEnumerable.SortLogically
        ' Digit runs compare as numbers and letters ignore case, which gives a9 < a10 < B2 < b10.
        Assert.Equal({"a9", "a10", "B2", "b10"}, Sorted)
        ' The enumerable overload returns a new sequence and leaves Names as it was. The array
        ' overload on the next line sorts in place.
        Assert.Equal("a10", Names(0))
        Names.SortLogically()
        Assert.Equal(Sorted, Names)
        ' A positive result means a10 sorts after a9, because 10 > 9 numerically, where an ordinal
        ' comparison would put "a10" first.
        Assert.True(LogicSortComparer.Default.Compare("a10", "a9") > 0)
    End Sub

    <Fact>
    Public Sub PermutateGivesEveryOrderingOnce()
        Dim Orderings = {1, 2, 3}.Permutate
        ' Three items give 3! = 6 orderings, all distinct, each holding the same items.
        Assert.Equal(6, Orderings.Count)
        Assert.Equal(6, Orderings.Select(Function(o) String.Join(",", o)).Distinct.Count)
        Assert.All(Orderings, Sub(o) Assert.Equal({1, 2, 3}, o.OrderBy(Function(i) i)))
        Assert.Equal({New List(Of Integer) From {7}}, {7}.Permutate)
        ' An empty input gives no orderings at all, not one empty ordering.
        Assert.Empty(New Integer() {}.Permutate)
    End Sub

    <Fact>
    Public Sub SlicesPutTheShortSliceWhereAsked()
        Dim Items = Enumerable.Range(1, 7)
        ' Slicing 1..7 by 3 gives 3,3,1 with the short slice last. True drops the short slice.
        Assert.Equal("1,2,3|4,5,6|7", Show(Items.SliceToSize(3)))
        Assert.Equal("1,2,3|4,5,6", Show(Items.SliceToSize(3, True)))
        ' The right-aligned form puts the short slice first instead, and True again drops it.
        Assert.Equal("1|2,3,4|5,6,7", Show(Items.SliceToSizeRightAligned(3)))
        Assert.Equal("2,3,4|5,6,7", Show(Items.SliceToSizeRightAligned(3, True)))
        ' With False, ten items come out in slices of 1,3,3,3, with the short slice first.
        Assert.Equal({1, 3, 3, 3}, Enumerable.Range(1, 10).SliceToCount(3, False).Select(Function(s) s.Count))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() Items.SliceToSize(0))
    End Sub

    Private Shared Function Show(Slices As IEnumerable(Of List(Of Integer))) As String
        Return String.Join("|", Slices.Select(Function(s) String.Join(",", s)))
    End Function

    <Fact>
    Public Sub OrderedGroupByGroupsOnlyNeighbours()
        ' Only adjacent equal keys are grouped, so "AABA" gives three groups where GroupBy would
        ' give two.
        Dim Groups = "AABA".OrderedGroupBy(Function(c) c)
        Assert.Equal("A2 B1 A1", String.Join(" ", Groups.Select(Function(g) g.Key & g.Count)))
        Assert.Equal(3, Groups.Count)
        Dim Info = {5, 6, 7}.SequenceInfo.ToList
        Assert.Equal({True, False, False}, Info.Select(Function(i) i.IsFirst))
        Assert.Equal({False, False, True}, Info.Select(Function(i) i.IsLast))
        ' A single element is both first and last, and ToString lists both flags before the value.
        Assert.Equal("First Last 5", {5}.SequenceInfo.Single.ToString)
        Assert.Empty(New Integer() {}.SequenceInfo)
    End Sub

    <Fact>
    Public Sub SearchesAndJoinsWorkOnWholeSequences()
        ' Matches may overlap, so "aa" is found at 0 and at 1 in "aaa".
        Assert.Equal({0, 1}, "aaa".AllIndicesOf("aa", StringComparison.Ordinal))
        Assert.Equal({1, 3}, {0, 1, 2, 1, 2}.AllIndicesOf({1, 2}))
        ' The start index 1 skips the 5 at index 0, so the search finds index 3.
        Assert.Equal(3, {5, 6, 7, 5}.IndexOfFirst(Function(i) i = 5, 1))
        ' The second lambda argument is the index. Over {5, 6} it is 0 and 1, never above 5, so
        ' the result is -1. If it were the item, 6 would match.
        Assert.Equal(-1, {5, 6}.IndexOfFirst(Function(i, n) n > 5))
        Dim Parts As IEnumerable(Of Integer)() = {({1, 2}), ({3})}
        ' Join places the {0} separator between parts but not at the ends. ConcatAll simply
        ' flattens them.
        Assert.Equal({1, 2, 0, 3}, Parts.Join({0}))
        Assert.Equal({1, 2, 3}, Parts.ConcatAll)
        ' The result starts at index 1 and takes 2 items.
        Assert.Equal({2, 3}, {1, 2, 3, 4}.SubSequence(1, 2))
        Assert.Equal(10, {1, 2, 3, 4}.Reduce(Function(a, b) a + b))
        Assert.Equal("bcd", "abcdef".SubstringBetween(1, 3))
        Assert.Equal("value", "key=value".SubstringAfter("="))
    End Sub

    <Fact>
    Public Sub SynchronizeRemovesThenAppends()
        Dim Target As New List(Of Integer) From {1, 2, 3}
        Dim Disposed As New List(Of Integer)
        ' Target keeps 1 and 3 in their own order and hands 2 to the callback, because 2 is absent
        ' from the new sequence. It appends 4 only once, although 4 appears twice.
        Target.Synchronize({3, 4, 1, 4}, AddressOf Disposed.Add)
        Assert.Equal({1, 3, 4}, Target)
        Assert.Equal({2}, Disposed)
        Dim Cache As New Dictionary(Of String, List(Of Integer))
        ' The first call creates and stores the list, and the second returns that same list.
        Assert.Same(Cache.GetOrNew("a"), Cache.GetOrNew("a"))
    End Sub

End Class
