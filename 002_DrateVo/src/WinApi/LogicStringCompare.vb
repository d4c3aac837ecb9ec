Imports System.Runtime.InteropServices

Namespace WinApi

    ''' <summary>
    ''' The natural string order of the Windows shell (shlwapi.dll): digits compare by their number value.
    ''' </summary>
    Public NotInheritable Class LogicStringCompare
        Private Sub New()
        End Sub

        <DllImport("shlwapi.dll", CharSet:=CharSet.Unicode, EntryPoint:="StrCmpLogicalW")>
        Public Shared Function CompareLogical(Left As String, Right As String) As Integer
        End Function

    End Class

End Namespace
