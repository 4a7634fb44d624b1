' Declares sequence number allocation for any type implementing IHasSequence: one value, a range
' of a requested size, or a list.
Imports RnD.Common.Interfaces

Namespace Common
    Public Interface ISequenceGenerator
        Function GetSequence(Of T As IHasSequence)() As Decimal
        Function GetSequenceRange(Of T As IHasSequence)(aNumberOfSequences As Decimal) As Decimal
        Function GetSequenceList(Of T As IHasSequence)(aNumberOfSequences As Integer) As List(Of Decimal)
    End Interface
End Namespace
