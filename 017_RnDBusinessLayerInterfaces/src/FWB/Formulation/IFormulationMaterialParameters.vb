Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Model.EF

Namespace FWB.Formulation
    ''' <summary>
    ''' Same save and update shape as the attribute contract, with RndvFmPs as the stored row.
    ''' </summary>
    Public Interface IFormulationMaterialParameters

        ''' <summary>
        ''' Saves or updates material parameters
        ''' </summary>
        Sub SaveOrUpdate(aMaterialFromDb As RndvFmMat, aMaterialDTO As FormulationMaterialDTO)

        ''' <summary>
        ''' Updates Parameter
        ''' </summary>
        ''' <param name="aParameterFromDb">Parameter from DB</param>
        ''' <param name="aParameterDTO">Parameter from client</param>
        Sub Update(aParameterFromDb As RndvFmPs, aParameterDTO As FormulationParameterDTO)

        ''' <summary>
        ''' Saves Parameter
        ''' </summary>
        ''' <param name="aParameterDTO">Parameter from client</param>
        Sub Save(aParameterDTO As FormulationParameterDTO)

        ''' <summary>
        ''' Load the list of formulations that needs to be re-loaded for each formulation assigned to the material.
        ''' </summary>
        Function PrepareSpecListForParametersLoad(aMaterial As FormulationMaterialDTO) As List(Of SpecValues)

        ''' <summary>
        ''' Returns a list of parameter lists, one inner list per group. Inputs are the material,
        ''' the selected parameters and the already loaded specification parameters.
        ''' </summary>
        Function CreateParametersAndCalculateParameterQuantities(aMaterial As FormulationMaterialDTO, aSelectedParameters As List(Of SelectedParameter), aLoadedParameters As List(Of RnD.BusinessLayer.Interfaces.Model.ParameterPPSGSpecificationDTO)) As List(Of List(Of FormulationParameterDTO))

    End Interface
End Namespace
