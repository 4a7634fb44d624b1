Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Model.EF

Namespace FWB.Formulation
    ''' <summary>
    ''' Same shape as the attribute contract, with RndvFmCPs as the stored row.
    ''' </summary>
    Public Interface IFormulationMaterialCalculatedParameters

        ''' <summary>
        ''' Saves or Updates Material Calculated Parameters
        ''' </summary>
        Sub SaveOrUpdate(aMaterialFromDb As RndvFmMat, aMaterialDTO As FormulationMaterialDTO)

        ''' <summary>
        ''' Updates Calculated Parameter
        ''' </summary>
        ''' <param name="aCalculatedParameterFromDb">Calculated parameters from DB</param>
        ''' <param name="aCalculatedParameterDTO">Calculated parameters from client</param>
        Sub Update(aCalculatedParameterFromDb As RndvFmCPs, aCalculatedParameterDTO As FormulationCalculatedParameterDTO)

        ''' <summary>
        ''' Saves Calculated Parameter
        ''' </summary>
        ''' <param name="aCalculatedParameterDTO">Calculated parameters from client</param>
        Sub Save(aCalculatedParameterDTO As FormulationCalculatedParameterDTO)

    End Interface
End Namespace
