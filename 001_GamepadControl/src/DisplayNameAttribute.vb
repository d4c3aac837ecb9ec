''' <summary>
''' Attribute holding a display name; ToString renders it attribute-style, so "Maustaste" becomes
''' "&lt;DisplayName(Maustaste)&gt;".
''' </summary>
Public Class DisplayNameAttribute
    Inherits Attribute

    Public ReadOnly Property DisplayName As String
    Public Sub New(NewDisplayName As String)
        _DisplayName = NewDisplayName
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("<DisplayName({0})>", DisplayName)
    End Function
End Class
