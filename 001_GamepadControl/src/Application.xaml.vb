''' <summary>
''' Code side of the application declared in Application.xaml; it adds no members of its own.
''' </summary>
Class Application

End Class
