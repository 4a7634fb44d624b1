' Declares listing conditions and inserting one from a condition-set condition DTO, with a decimal
' returned.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Condition
    Public Interface ICondition
        Function GetConditions() As IQueryable(Of ConditionDTO)

        Function InsertCondition(aCnCs As ConditionSetConditionDTO) As Decimal
    End Interface
End Namespace
