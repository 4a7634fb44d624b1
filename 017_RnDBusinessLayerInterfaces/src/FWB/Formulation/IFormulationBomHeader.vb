Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Model.EF

Namespace FWB.Formulation
    ''' <summary>
    ''' GetFormulationBomHeaderEntity exposes the Entity Framework type RndvFmBomHeader, while
    ''' GetFormulationBomHeader returns a DTO. Only the entity variant ties callers to the data
    ''' model.
    ''' </summary>
    Public Interface IFormulationBomHeader

        ''' <summary>
        ''' Returns Formulation BOM Header DB Entity for given request 
        ''' </summary>
        ''' <param name="aRequest">The request.</param>
        Function GetFormulationBomHeaderEntity(aRequest As Decimal) As RndvFmBomHeader

        ''' <summary>
        ''' Returns Formulation BOM Header DTO for given request 
        ''' </summary>
        ''' <param name="aRequest">The request.</param>
        Function GetFormulationBomHeader(aRequest As Decimal) As FormulationBomHeaderDTO

        ''' <summary>
        ''' Saves the formulation BOM header link in the database
        ''' </summary>
        ''' <param name="aFormulationBomHeader">The formulation BOM header</param>
        Sub SaveOrUpdate(aFormulationBomHeader As FormulationBomHeaderDTO)

        ''' <summary>
        ''' Copy bill of material header from Source Request Id to Destination Request Id
        ''' </summary>
        ''' <param name="aSourceRequestId">Source request Id</param>
        ''' <param name="aDestinationRequestId">Destination request Id</param>
        Function CopyBomHeader(aSourceRequestId As Decimal, aDestinationRequestId As Decimal) As FormulationBomHeaderDTO
    End Interface
End Namespace
