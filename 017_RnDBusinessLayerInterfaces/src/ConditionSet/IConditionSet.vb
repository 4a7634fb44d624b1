' Declares condition set creation, header listing, empty or full reads by id, and updates that
' compare a new item with an old one.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace ConditionSet
    Public Interface IConditionSet
        Function Create() As ConditionSetFullDTO

        Function GetHeaders() As IQueryable(Of ConditionSetHeaderDTO)

        Function GetEmpty() As ConditionSetFullDTO
        Function GetFull(aID As Decimal) As ConditionSetFullDTO

        Sub Update(aNewItem As ConditionSetFullDTO, aOldItem As ConditionSetFullDTO)
    End Interface
End Namespace
