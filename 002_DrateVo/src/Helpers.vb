Imports DrateVo.WinApi
Imports DrateVo.Extensions
Imports DrateVo.Emit.IL

''' <summary>
''' Holds static helpers only, and the private constructor stops instances.
''' </summary>
Public NotInheritable Class Helpers
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Liefert zu dem gegebenen Pfad den Pfad, in welchem Verweise auf übergeordnete Verzeichnisse ("..") aufgelöst sind.
    ''' </summary>
    ''' <param name="RelativePath">Der zu verwendende Pfad. Kann absolut oder relativ angegeben werden.</param>
    ''' <returns>Den zu RelativePath gehörenden aufgelösten Pfad.</returns>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerStepThrough>
    Public Shared Function GetAbsolutePath(ByVal RelativePath As String) As String
        ' Splits only on DirectorySeparatorChar, and "." and empty segments are kept. Example:
        ' "C:\a\b\..\c" gives "C:\a\c". A ".." with nothing left to remove throws
        ' ArgumentException.
        Dim m_List As New System.Collections.Generic.List(Of String)
        For Each Item As String In RelativePath.Split(System.IO.Path.DirectorySeparatorChar)
            If Item = ".." Then
                If m_List.Count = 0 Then Throw New System.ArgumentException("Es kann nicht in das übergeordnete Verzeichnis gewechselt werden, weil keines mehr existiert. Erfolgreiche Elemente: " & m_List.Count.ToString, "RelativePath")
                m_List.RemoveAt(m_List.Count - 1)
            Else
                m_List.Add(Item)
            End If
        Next
        Return String.Join(System.IO.Path.DirectorySeparatorChar, m_List)
    End Function

    ''' <summary>
    ''' Liefert zu den gegebenen Pfadteilen den Pfad, in welchem Verweise auf übergeordnete Verzeichnisse ("..") aufgelöst sind.
    ''' </summary>
    ''' <param name="RelativePathParts">Einige Pfadteile, welche den Pfad herstellen.</param>
    ''' <returns>Den zu RelativePathParts gehörenden aufgelösten Pfad.</returns>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerStepThrough>
    Public Shared Function GetAbsolutePath(ByVal ParamArray RelativePathParts() As String) As String
        ' Path.Combine drops all parts before the last rooted one, so a rooted later part
        ' replaces the earlier ones.
        Return Helpers.GetAbsolutePath(System.IO.Path.Combine(RelativePathParts))
    End Function

    ''' <summary>
    ''' Liefert eine Referenz auf den objektiven Wert.
    ''' </summary>
    ''' <param name="Value">Der objektive Wert, dessen Referenz zu permitieren ist.</param>
    ''' <returns>Einen Pointer zum Wert.</returns>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerStepThrough>
    Public Shared Function GetObjectAddress(ByVal Value As Object) As IntPtr
        ' The Static method is built once, in the module of the assembly that makes the first
        ' call, and reused afterwards. Its body returns the object reference itself as a
        ' native integer.
        Static AddressMethod As System.Reflection.Emit.DynamicMethod = New System.Reflection.Emit.DynamicMethod("GetObjectAddress", GetType(IntPtr), New Type() {GetType(Object)}, System.Reflection.Assembly.GetCallingAssembly.ManifestModule).ButAlso(
        Sub(i As System.Reflection.Emit.DynamicMethod)
            With i.GetILGenerator
                .Ldarg_0()
                .Conv_I()
                .Ret()
            End With
        End Sub)
        ' The garbage collector can move the object, so the address holds only while the
        ' object stays in place.
        Return DirectCast(AddressMethod.Invoke(Nothing, New Object() {Value}), IntPtr)
    End Function

    ''' <summary>
    ''' Zeigt eine einfache MessageBox an.
    ''' </summary>
    ''' <param name="Message">Die anzuzeigende Nachricht.</param>
    ''' <remarks></remarks>
    Public Shared Sub MessageBox(ByVal Message As String)
        System.Windows.Forms.MessageBox.Show(Message)
    End Sub

    ''' <summary>
    ''' Setzt den Inhalt der Zwischenablage.
    ''' </summary>
    ''' <param name="Text">Der Text, in welchen die Zwischenablage versetzt werden muss.</param>
    ''' <remarks></remarks>
    Public Shared Sub SetClipboard(ByVal Text As String)
        ' Null is passed as an empty string, since WPF's SetText does not accept null.
        ' Clipboard calls need an STA thread.
        System.Windows.Clipboard.SetText(If(Text, String.Empty))
    End Sub

    ''' <summary>
    ''' Liefert den Inhalt der Zwischenablage zurück.
    ''' </summary>
    ''' <returns>Den Zwischenablageninhalt.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetClipboard() As String
        Return System.Windows.Clipboard.GetText()
    End Function

    ''' <summary>
    ''' Liefert eine typsichere Liste aller möglichen Werte des Enums T.
    ''' </summary>
    ''' <typeparam name="T">Der Typ, welcher geprüft werden soll.</typeparam>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetEnumValues(Of T As Structure)() As System.Collections.Generic.List(Of T)
        ' Structure cannot require an Enum, so the check happens at run time.
        If Not GetType(T).IsEnum Then Throw New System.Data.InvalidConstraintException(GetType(T).Name & " ist kein Enum-Typ.")
        Return GetType(T).GetEnumValues.AsTypedEnumerable(Of T).ToList
    End Function

    ''' <summary>
    ''' Wandelt den Enum-Wert in ihren zugrundeliegenden Datentypen um, welcher bei der Deklaration als Unterwerttyp angegeben wurde.
    ''' </summary>
    ''' <param name="Target">Dieser Enum-Wert wird in seinen Unterwerttyp umgewandelt.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function EnumToUnderlyingType(ByVal Target As System.Enum) As Object
        Return Convert.ChangeType(Target, Target.GetType.GetEnumUnderlyingType)
    End Function

    ''' <summary>
    ''' Diese Funktion bewirkt, dass der übergebene Code nach der angegebenen Zeitspanne ausgeführt wird, ohne dass der aktuelle Thread blockiert wird.
    ''' </summary>
    ''' <param name="Delay">Die zu wartende Zeitspanne.</param>
    ''' <param name="Callback">Diese Methode wird aufgerufen, sobald die Verzögerung endet.</param>
    ''' <remarks></remarks>
    Public Shared Sub AsyncSleep(ByVal Delay As System.TimeSpan, ByVal Callback As System.Action)
        If Callback Is Nothing Then Throw New System.ArgumentNullException("Callback")
        If Delay < System.TimeSpan.Zero Then Throw New System.ArgumentOutOfRangeException("Delay", "Die Verzögerung darf nicht negativ sein.")

        ' AutoReset False makes the timer fire once. Elapsed runs on a thread-pool thread, so
        ' Callback does not run on the calling thread, and UI code must marshal back itself.
        Dim m_Timer = New System.Timers.Timer()
        m_Timer.AutoReset = False
        ' The timer takes no interval of 0, so a zero delay waits its shortest one, 1 ms.
        m_Timer.Interval = Math.Max(Delay.TotalMilliseconds, 1)
        AddHandler m_Timer.Elapsed,
            Sub(Caller As System.Object, Arguments As System.Timers.ElapsedEventArgs)
                ' The timer is disposed before Callback runs, so an exception from Callback
                ' does not keep it running.
                m_Timer.Dispose()
                Callback()
            End Sub
        m_Timer.Start()
    End Sub

    ''' <summary>
    ''' Liefert den zu einer Zeitzeile zugehörenden Zeitpunkkt.
    ''' </summary>
    ''' <param name="SecondsSinceEpocheBegin">Die Anzahl von Sekunden seit dem 1. Januar 1970 (UTC).</param>
    ''' <returns>Das zugehörende UTC-Datum.</returns>
    ''' <remarks></remarks>
    Public Shared Function UnixTimestampToUtc(ByVal SecondsSinceEpocheBegin As Long) As Date
        With New Date(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)
            ' Negative values give times before the epoch, and 86400 gives one day after it.
            ' Results outside the Date range throw ArgumentOutOfRangeException.
            Return .AddSeconds(SecondsSinceEpocheBegin)
        End With
    End Function

    Public Shared Function ShowThreadExceptionDialog(ByVal Exception As System.Exception) As ThreadExceptionDialogResult
        ' Shows the dialog modally and blocks the calling thread until it closes. Results
        ' other than Cancel and Abort cast to values with no enum name.
        Using dlg = New System.Windows.Forms.ThreadExceptionDialog(Exception)
            Return CType(dlg.ShowDialog(), ThreadExceptionDialogResult)
        End Using
    End Function
    Public Enum ThreadExceptionDialogResult
        [Continue] = System.Windows.Forms.DialogResult.Cancel
        ExitApplication = System.Windows.Forms.DialogResult.Abort
    End Enum

    ''' <summary>
    ''' Gibt die Debug-Ausgabe mither.
    ''' </summary>
    ''' <param name="Message">Die Nachricht.</param>
    ''' <remarks></remarks>
    Public Shared Sub DebugPrint(ByVal Message As String)
        ' Debug.Print is conditional on DEBUG, so in builds of this library without DEBUG
        ' nothing is printed.
        System.Diagnostics.Debug.Print(Message)
    End Sub


    ''' <summary>
    ''' Gibt die Debug-Ausgabe mither, nachdem die Nachricht formatiert wurde.
    ''' </summary>
    ''' <param name="Message">Die Nachricht.</param>
    ''' <param name="Args">Die Variablen, welche formatiert werden sollen.</param>
    ''' <remarks></remarks>
    Public Shared Sub DebugPrint(ByVal Message As String, ByVal ParamArray Args() As Object)
        ' Message is a composite format string filled from Args, as in String.Format.
        System.Diagnostics.Debug.Print(Message, Args)
    End Sub

End Class
