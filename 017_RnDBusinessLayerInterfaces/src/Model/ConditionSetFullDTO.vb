' Extends a condition set header with its attributes and condition rows; both start as empty lists
' rather than Nothing.
Imports RnD.Common.Interfaces

Namespace Model

    Public Class ConditionSetFullDTO
        Inherits ConditionSetHeaderDTO

        Public Property Attributes As IEnumerable(Of AttributeDTO) = New List(Of AttributeDTO)

        Public Property Conditions As IEnumerable(Of ConditionSetConditionDTO) = New List(Of ConditionSetConditionDTO)

    End Class

End Namespace
