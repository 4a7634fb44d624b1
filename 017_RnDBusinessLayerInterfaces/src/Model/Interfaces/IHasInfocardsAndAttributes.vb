Namespace Model.Interfaces
    ''' <summary>
    ''' A DTO carrying both its info cards and its attributes.
    ''' </summary>
    Public Interface IHasInfocardsAndAttributes
        Inherits IHasInfoCards, IHasAttributes
    End Interface
End Namespace
