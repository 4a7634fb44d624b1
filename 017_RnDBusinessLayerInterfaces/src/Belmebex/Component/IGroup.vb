' Declares lookup, creation and update for component groups, with the new DTO before the old one.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Belmebex.Component

Public Interface IGroup

    Function GetHeaders() As IQueryable(Of ComponentGroupDTO)
    Function GetFull(id As Decimal) As ComponentGroupDTO
    Sub UpdateGroup(aNewGroup As ComponentGroupDTO, aOldGroup As ComponentGroupDTO)
    Function CreateGroup() As ComponentGroupDTO

End Interface

End Namespace
