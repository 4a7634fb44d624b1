Namespace Model.Interfaces
    ''' <summary>
    ''' Marks a DTO that hangs below a parent object.
    ''' </summary>
    Public Interface IHasParent
    End Interface
End Namespace
