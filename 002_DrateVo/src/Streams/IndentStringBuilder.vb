' Builds text in a StringBuilder, prefixing lines with indentation. IndentLevel counts nesting
' steps raised by Indent and lowered by UnIndent, and each step writes IndentationsPerLevel copies
' of IndentChar; only AppendIndentation and the AppendLine overloads taking text write that
' prefix, while Append and the bare AppendLine add none. Length, the indexer and ToString read the
' built text directly.
Namespace Streams
    Public Class IndentStringBuilder

        Public Property IndentLevel As Integer
            <DebuggerStepThrough()>
            Get
                Return _IndentLevel
            End Get
            <DebuggerStepThrough()>
            Set(ByVal value As Integer)
                ' Zero is allowed, and any non-negative level can be set directly instead of
                ' calling Indent repeatedly.
                If value < 0 Then Throw New ArgumentOutOfRangeException("value", value, "Die Einrückung darf nicht negativ sein.")
                _IndentLevel = value
            End Set
        End Property
        Private _IndentLevel As Integer = 0

        Public Property IndentationsPerLevel As Integer
            <DebuggerStepThrough()>
            Get
                Return _IndentationsPerLevel
            End Get
            <DebuggerStepThrough()>
            Set(ByVal value As Integer)
                ' Zero is accepted and turns indentation off.
                If value < 0 Then Throw New ArgumentOutOfRangeException("value", value, "Die Einrückung darf nicht negativ sein.")
                _IndentationsPerLevel = value
            End Set
        End Property
        Private _IndentationsPerLevel As Integer = 4

        Public Property IndentChar As Char = " "c

        Public ReadOnly Property Length As Integer
            Get
                Return SB.Length
            End Get
        End Property

        Default Public Property Chars(ByVal Index As Integer) As Char
            Get
                ' Indexes the whole built text, indentation included.
                Return SB(Index)
            End Get
            Set(ByVal value As Char)
                SB(Index) = value
            End Set
        End Property

        ''' <remarks>Da Delegates nicht konkurriert werden können, ist auf eine Thread-sichere API nur bedingt Wert zu legen. Bei Bedarf kann ein Lock auf mehreren
        ''' Ebenen etabliert werden; das ist aber eher unwahrscheinlich.</remarks>
        <DebuggerStepThrough()>
        Public Sub Indent()

            _IndentLevel += 1

        End Sub

        ''' <remarks>Da Delegates nicht konkurriert werden können, ist auf eine Thread-sichere API nur bedingt Wert zu legen. Bei Bedarf kann ein Lock auf mehreren
        ''' Ebenen etabliert werden; das ist aber eher unwahrscheinlich.</remarks>
        <DebuggerStepThrough()>
        Public Sub UnIndent()

            ' Keeps the level at zero or above, the same rule the IndentLevel setter enforces.
            If _IndentLevel = 0 Then Throw New InvalidOperationException("Es kann nicht weiter ausgerückt werden.")

            _IndentLevel -= 1

        End Sub

        <DebuggerStepThrough()>
        Public Sub AppendIndentation()

            ' Width is level times step, e.g. level 2 with 4 per level gives 8 characters; at
            ' level 0 an empty string is added.
            SB.Append(New String(_IndentChar, _IndentLevel * _IndentationsPerLevel))

        End Sub

        <DebuggerStepThrough()>
        Public Sub Append(ByVal Value As String)

            SB.Append(Value)

        End Sub

        <DebuggerStepThrough()>
        Public Sub Append(ByVal Value As String, ByVal ParamArray Args() As Object)

            ' Value is a composite format string, so literal braces in it must be doubled.
            SB.Append(String.Format(Value, Args))

        End Sub

        <DebuggerStepThrough()>
        Public Sub AppendLine()

            ' Ends the line without indentation, so an empty line carries no trailing spaces.
            SB.AppendLine()

        End Sub

        <DebuggerStepThrough()>
        Public Sub AppendLine(ByVal Value As String)

            ' Text added by Append before this call stays in front of the prefix, e.g. Append("a")
            ' then AppendLine("b") gives a, the spaces, then b.
            AppendIndentation()

            SB.AppendLine(Value)

        End Sub

        <DebuggerStepThrough()>
        Public Sub AppendLine(ByVal Value As String, ByVal ParamArray Args() As Object)

            AppendIndentation()

            SB.AppendLine(String.Format(Value, Args))

        End Sub

        <DebuggerStepThrough()>
        Public Overrides Function ToString() As String

            Return SB.ToString

        End Function

        Private SB As New System.Text.StringBuilder

    End Class
End Namespace
