' Declares reading the conditions of one condition set and updating them by comparing new and old
' lists, with an optional parent id.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace ConditionSetCondition
    Public Interface IConditionSetCondition
        Function GetConditions(aConditionSet As Decimal) As IQueryable(Of ConditionSetConditionDTO)

        Sub Update(aNewConditionSetConditions As List(Of ConditionSetConditionDTO), aOldConditionSetConditions As List(Of ConditionSetConditionDTO), Optional aParentId As Decimal? = Nothing)
    End Interface
End Namespace
