''' <summary>
''' Exception whose message always starts with "Nope.": each constructor prefixes it, adds any given
''' text after a space and passes an inner exception through to the base.
''' </summary>
Public Class NopeException
    Inherits Exception

    <DebuggerStepThrough()>
    Public Sub New()

        MyBase.New("Nope.")

    End Sub

    <DebuggerStepThrough()>
    Public Sub New(ByVal NewNopeMessage As String)

        MyBase.New("Nope. " & NewNopeMessage)

    End Sub

    <DebuggerStepThrough()>
    Public Sub New(ByVal NewInnerException As Exception)

        MyBase.New("Nope.", NewInnerException)

    End Sub

    <DebuggerStepThrough()>
    Public Sub New(ByVal NewNopeMessage As String, ByVal NewInnerException As Exception)

        MyBase.New("Nope. " & NewNopeMessage, NewInnerException)

    End Sub

End Class
