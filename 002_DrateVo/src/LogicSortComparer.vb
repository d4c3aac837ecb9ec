''' <summary>
''' Compares strings by passing both to WinApi.LogicStringCompare.CompareLogical and returning its
''' result unchanged, and the shared Default instance can be reused for every sort.
''' </summary>
Public Class LogicSortComparer
    Implements System.Collections.Generic.IComparer(Of String)

    Public Shared ReadOnly [Default] As LogicSortComparer = New LogicSortComparer

    Public Function Compare(Left As String, Right As String) As Integer Implements System.Collections.Generic.IComparer(Of String).Compare
        Return WinApi.LogicStringCompare.CompareLogical(Left, Right)
    End Function

End Class
