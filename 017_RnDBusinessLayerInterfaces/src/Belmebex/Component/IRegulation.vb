' Declares lookup, creation and update for regulations, with the new DTO passed before the old.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Belmebex.Component

Public Interface IRegulation

    Function GetHeaders() As IQueryable(Of RegulationDTO)
    Function GetFull(id As Decimal) As RegulationDTO
    Sub UpdateRegulation(aNewRegulation As RegulationDTO, aOldRegulation As RegulationDTO)
    Function CreateRegulation() As RegulationDTO

End Interface

End Namespace
