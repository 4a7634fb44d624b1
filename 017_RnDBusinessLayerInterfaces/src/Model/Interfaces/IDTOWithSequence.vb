Namespace Model.Interfaces
    ''' <summary>
    ''' A DTO kept in order by its sequence number; null means no sequence yet.
    ''' </summary>
    Public Interface IDTOWithSequence
        Property Sequence() As Decimal?
    End Interface
End Namespace
