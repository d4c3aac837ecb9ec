''' <summary>
''' Presents a whole exception chain as one exception. Message, Source, HelpLink, StackTrace,
''' ToString and Data are merged from the underlying exception and every exception nested in it,
''' and captured once in the constructor.
''' </summary>
Public Class MaskingException
    Inherits Exception

    Private _UnderlyingException As Exception
    Public ReadOnly Property UnderlyingException As Exception
        Get
            Return _UnderlyingException
        End Get
    End Property

    ''' <summary>
    ''' The constructor fills this list outermost first. The field initializer has already run
    ''' by then, because initializers run right after MyBase.New.
    ''' </summary>
    Private NestedExceptions As New List(Of Exception)

    ''' <summary>Creates a new <see cref="MaskingException"/> to act as a masking exception for an underlying exception.</summary>
    Public Sub New(ByVal NewUnderlyingException As Exception)
        MyBase.New()

        'Die base.New()-Überladung wird nicht aufgerufen, weil als Base-Exception stattdessen eine andere ausgegeben wird.

        _UnderlyingException = NewUnderlyingException

        'Um den Base-Fake zu vervollständigen, wird ein Hack benötigt. Ansonsten gibt es keine Möglichkeit, die nötigen Daten
        'zur Verfügung zu stellen, ohne dass diese hier neu zusammengebastelt werden müssen.
        GetType(Exception).GetField("_innerException", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Me, _UnderlyingException)

        ' The underlying exception must not be Nothing, because its InnerException is read in
        ' the loop below.
        Dim CurrentException As Exception = _UnderlyingException

        Do
            NestedExceptions.Add(CurrentException)

            CurrentException = CurrentException.InnerException

        Loop While CurrentException IsNot Nothing

        'Die Data-Collection wird neu erstellt, denn die gemerge'te Data-Collection soll unverändert bleiben.
        For Each NestedException As Exception In NestedExceptions
            ' Keys and Values are walked in step, so each key is paired with the value at the
            ' same position. This relies on both enumerating in the same order.
            Dim KeysEnumerator = NestedException.Data.Keys.GetEnumerator

            Dim ItemsEnumerator = NestedException.Data.Values.GetEnumerator

            While KeysEnumerator.MoveNext AndAlso ItemsEnumerator.MoveNext
                ' A key repeated further down the chain keeps the outer exception's value.
                If Not _Data.ContainsKey(KeysEnumerator.Current) Then _Data.Add(KeysEnumerator.Current, ItemsEnumerator.Current)
            End While
        Next NestedException
        ' Each entry is the type name, a colon, a line break and then the text, with a blank
        ' line between entries. For example, "IOException:", its message, a blank line, then
        ' "FileNotFoundException:" and its message.
        _HelpLink = JoinAllStrings(Function(i) i.HelpLink)
        _Message = JoinAllStrings(Function(i) i.Message)
        _Source = JoinAllStrings(Function(i) i.Source)
        _StackTrace = JoinAllStrings(Function(i) i.StackTrace)
        ' These are snapshots, so later changes to the wrapped exceptions are not reflected
        ' here or in ToString.
        ToStringResult = JoinAllStrings(Function(i) i.ToString)
    End Sub


    ''' <summary>Joins the strings returned for every exception using the <paramref name="Selector"/>.</summary>
    Private Function JoinAllStrings(ByVal Selector As Func(Of Exception, String)) As String
        Return String.Join(Environment.NewLine & Environment.NewLine, NestedExceptions.Select(Function(i) i.GetType.Name & ":" & Environment.NewLine & Selector(i)))
    End Function


    Private _Data As New Dictionary(Of Object, Object)
    Public Overrides ReadOnly Property Data As System.Collections.IDictionary
        Get
            Return _Data
        End Get
    End Property


    ''' <summary>
    ''' True when obj is this wrapper, or equals the underlying exception or any exception nested
    ''' in it, judged by each one's own Equals.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        For Each NestedException As Exception In NestedExceptions
            If NestedException.Equals(obj) Then
                Return True
            End If
        Next NestedException

        Return obj Is Me
    End Function


    ''' <summary>
    ''' Returns the underlying exception itself, not the innermost exception of its chain.
    ''' </summary>
    Public Overrides Function GetBaseException() As System.Exception
        Return _UnderlyingException 'Die "eigentliche" BaseException ist nicht aufzufinden.
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return _UnderlyingException.GetHashCode
    End Function


    ''' <summary>
    ''' Writes the underlying exception's data, not the merged values held here.
    ''' </summary>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        _UnderlyingException.GetObjectData(info, context)
    End Sub


    Public Overrides Property HelpLink As String
        Get
            Return _HelpLink
        End Get
        Set(value As String)
            _UnderlyingException.HelpLink = value
            _HelpLink = value
        End Set
    End Property

    Dim _HelpLink As String

    Private _Message As String
    Public Overrides ReadOnly Property Message As String
        Get
            Return _Message
        End Get
    End Property


    Private _Source As String
    Public Overrides Property Source As String
        Get
            Return _Source
        End Get
        Set(value As String)
            _Source = value
        End Set
    End Property


    Private _StackTrace As String
    Public Overrides ReadOnly Property StackTrace As String
        Get
            Return _StackTrace 'Jede Exception hat ihren eigenen StackTrace.
        End Get
    End Property

    Private ToStringResult As String
    Public Overrides Function ToString() As String
        Return ToStringResult
    End Function
End Class
