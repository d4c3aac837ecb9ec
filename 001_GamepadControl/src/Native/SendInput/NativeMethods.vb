Imports System.Runtime.InteropServices
Namespace Native.SendInput
''' <summary>
''' Represents a class that provides access to native Windows API SendInput function.
''' </summary>
Public Class NativeMethods

    ''' <summary>
    ''' SetLastError makes GetLastWin32Error return this call's error rather than one left by a
    ''' later runtime call.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendInput", ExactSpelling:=True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Private Shared Function U_SendInput(<[In]()> ByVal nInputs As UInteger, _
    <[In](), MarshalAs(UnmanagedType.Struct)> ByRef pInputs As Input, _
    <[In]()> ByVal cbSize As Integer) As UInteger
    End Function

    ''' <summary>
    ''' Wrapper for the SendInput function.
    ''' </summary>
    ''' <param name="Data">The SendInput structure</param>
    Public Shared Sub SendInput(ByVal Data As Input)
        ' Passes one INPUT by reference as a one-element array; cbSize must be its marshaled size
        ' or SendInput fails.
        Dim Result As UInteger = U_SendInput(1, Data, Marshal.SizeOf(Data))

        Dim Err As Integer = Marshal.GetLastWin32Error()
        If (Err <> 0) Then
        End If
    End Sub

    ''' <summary>
    ''' Dispatches the SendInput structure to the receiving thread.
    ''' </summary>
    ''' <param name="Data">The SendInput structure.</param>
    Public Shared Sub DispatchSendInput(ByVal Data As Input)
        SendInput(Data)
    End Sub
End Class
End Namespace
