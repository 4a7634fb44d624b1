' Holds one condition value for a protocol row within a condition set, keyed by nullable Decimal
' ids, with the value itself kept as text.
Namespace Model
    Public Class ProtocolConditionSetConditionDTO
        Inherits RnD.Common.Interfaces.BaseDTO
        Public Property Protocol As Decimal?
        Public Property Version As Decimal?
        Public Property ProtocolRow As Decimal?
        Public Property ConditionSet As Decimal?
        Public Property Condition As Decimal?
        Public Property ConditionSequence As Decimal?
        Public Property Value As String
    End Class
End Namespace
