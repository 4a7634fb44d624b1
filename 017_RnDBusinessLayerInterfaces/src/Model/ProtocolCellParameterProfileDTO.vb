' Holds one link between a protocol cell and a parameter profile as nullable Decimal keys,
' deriving from ContextKeysDTO and implementing IConfigurationalEntityWithContext rather than
' inheriting BaseDTO.
Namespace Model
    Public Class ProtocolCellParameterProfileDTO
        Inherits ContextKeysDTO
        Implements RnD.Common.Interfaces.IConfigurationalEntityWithContext

        Public Property Protocol As Decimal?
        Public Property Version As Decimal?
        Public Property ParameterProfile As Decimal?
        Public Property ParameterProfileVersion As Decimal?
        Public Property ProtocolRow As Decimal?
        Public Property ProtocolColumn As Decimal?
        Public Property Sequence As Decimal?

    End Class
End Namespace
