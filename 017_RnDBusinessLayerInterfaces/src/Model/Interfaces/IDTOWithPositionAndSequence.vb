' Extends sequence ordering with a non-nullable decimal position.
Namespace Model.Interfaces

    Public Interface IDTOWithPositionAndSequence
        Inherits IDTOWithSequence
        Property Position() As Decimal
    End Interface

End Namespace
