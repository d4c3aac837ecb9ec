Imports System.Runtime.InteropServices

Namespace WinApi

    ''' <summary>
    ''' System-wide hotkeys of user32.dll.
    ''' </summary>
    Public NotInheritable Class HotKeys
        ''' <summary>
        ''' The constructor is private so no instance can be made, and only the shared imports are
        ''' used.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' SetLastError lets Marshal.GetLastWin32Error give the reason after a False return.
        ''' </summary>
        <DllImport("user32.dll", SetLastError:=True)>
        Public Shared Function RegisterHotKey(hWnd As IntPtr, id As Integer, fsModifiers As Integer, vk As Integer) As Boolean
        End Function

        <DllImport("user32.dll", SetLastError:=True)>
        Public Shared Function UnregisterHotKey(hWnd As IntPtr, id As Integer) As Boolean
        End Function

    End Class

End Namespace
