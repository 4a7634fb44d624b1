' Holds one link between a protocol cell and an info profile as nullable Decimal keys plus row,
' column and sequence, all Nothing until set.
Namespace Model
    Public Class ProtocolCellInfoProfileDTO
        Inherits RnD.Common.Interfaces.BaseDTO

        Public Property Protocol As Decimal?
        Public Property Version As Decimal?
        Public Property InfoProfile As Decimal?
        Public Property InfoProfileVersion As Decimal?
        Public Property ProtocolRow As Decimal?
        Public Property ProtocolColumn As Decimal?
        Public Property Sequence As Decimal?

    End Class
End Namespace
