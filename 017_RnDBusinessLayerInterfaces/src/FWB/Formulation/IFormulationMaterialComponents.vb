Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Model.EF

Namespace FWB.Formulation
    ''' <summary>
    ''' Component lists are read per request id and material id. Plain components and rolled-up
    ''' components each have their own DTO type, and both kinds are saved here.
    ''' </summary>
    Public Interface IFormulationMaterialComponents


        ''' <summary>
        ''' Loads formulation components
        ''' </summary>
        ''' <param name="aRequestId">Request Id</param>
        ''' <param name="aMat">Formulation Material Id</param>
        Function GetFormulationComponentList(aRequestId As Decimal, aMat As Decimal) As List(Of FormulationComponentDTO)
        ''' <summary>
        ''' Gets the grid data for the Rolled-up Components View
        ''' </summary>
        ''' <param name="aRequestId">The requestId of the material.</param>
        ''' <param name="aMat">The MAT_ID of the material.</param>
        ''' <returns>List of formulation components</returns>
        Function GetFormulationRolledupComponentList(aRequestId As Decimal, aMat As Decimal) As List(Of FormulationRolledupComponentDTO)

        ''' <summary>
        ''' Builds the list from a specification id and its version rather than from a request and
        ''' material.
        ''' </summary>
        Function BuildFormulationComponentList(aSpecification As Decimal, aSpecVersion As Decimal) As List(Of FormulationComponentDTO)

        ''' <summary>
        ''' Starts from a root material DTO and returns detail rows.
        ''' </summary>
        Function GetAllComponentDetails(aRootMaterial As FormulationMaterialDTO) As List(Of FormulationComponentDetailsDTO)

        ''' <summary>
        ''' Saves or updates material components
        ''' </summary>
        Sub SaveOrUpdateComponentList(aMaterialFromDb As RndvFmMat, aMaterialDTO As FormulationMaterialDTO)
        ''' <summary>
        ''' Updates Material Component
        ''' </summary>
        ''' <param name="aComponentFromDb">Component from DB</param>
        ''' <param name="aComponentDTO">Component from client</param>
        Sub UpdateComponent(aComponentFromDb As RndvFmComp, aComponentDTO As FormulationComponentDTO)

        ''' <summary>
        ''' Saves a component and its transfer informations( used in rework formulation mechanism)
        ''' </summary>
        ''' <param name="aMaterialDTO">The material that has the component</param>
        ''' <param name="aComponentDTO">The component which has com_id = -1 (new record)</param>
        ''' <param name="aInfoCard">the information card id</param>
        ''' <param name="aInfoCardNodeNumber">the identifier of information card in MatCom table</param>
        ''' <param name="aInfoFieldNodeNumber">the document link identifier</param>
        Sub SaveComponent(ByVal aMaterialDTO As FormulationMaterialDTO, ByVal aComponentDTO As FormulationComponentDTO, ByVal aInfoCard As Decimal, ByVal aInfoCardNodeNumber As Decimal, ByVal aInfoFieldNodeNumber As Decimal)

        ''' <summary>
        ''' Rolled-up counterpart of SaveOrUpdateComponentList, pairing the database material entity
        ''' with the client DTO.
        ''' </summary>
        Sub SaveOrUpdateRolledupComponentList(aMaterialFromDb As RndvFmMat, aMaterialDTO As FormulationMaterialDTO)

        ''' <summary>
        ''' Pairs an existing RndvFmRolledupComp row with its client DTO. New rolled-up rows go
        ''' through SaveRolledupComponent instead.
        ''' </summary>
        Sub UpdateRolledupComponent(aRolledupComponentFromDb As RndvFmRolledupComp, aRolledupComponentDTO As FormulationRolledupComponentDTO)

        ''' <summary>
        ''' Saves a rolled up component and its transfer informations( used in rework formulation mechanism)
        ''' </summary>
        ''' <param name="aMaterialDTO">The material that has the component</param>
        ''' <param name="aRolledupComponentDTO">The rolled up component which has nodeId = 0 (new record)</param>
        ''' <param name="aInfoCard">the information card id</param>
        ''' <param name="aInfoCardNodeNumber">the identifier of information card in MatCom table</param>
        ''' <param name="aInfoFieldNodeNumber">the document link identifier</param>
        Sub SaveRolledupComponent(ByVal aMaterialDTO As FormulationMaterialDTO, ByVal aRolledupComponentDTO As FormulationRolledupComponentDTO, ByVal aInfoCard As Decimal, ByVal aInfoCardNodeNumber As Decimal, ByVal aInfoFieldNodeNumber As Decimal)

    End Interface
End Namespace
