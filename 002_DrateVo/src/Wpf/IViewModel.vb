Namespace Wpf

    ''' <summary>
    ''' A view model which projects one object of type <typeparamref name="T"/>.
    ''' </summary>
    Public Interface IViewModel(Of T)
        ReadOnly Property Target As T
    End Interface

End Namespace
