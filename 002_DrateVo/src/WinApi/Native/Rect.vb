' A rectangle given by its four edge coordinates as 32-bit integers.
Namespace WinApi.Native

    Friend Structure Rect
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

End Namespace
