Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Model.EF

Namespace FWB.Formulation
    ''' <summary>
    ''' SaveOrUpdate pairs the material entity loaded from the database with the client DTO. Update
    ''' pairs an existing RndvFmMatAu row with its DTO, and Save takes only a DTO because there is
    ''' no row yet.
    ''' </summary>
    Public Interface IFormulationMaterialAttributes

        ''' <summary>
        ''' Saves or updates material attributes
        ''' </summary>
        Sub SaveOrUpdate(aMaterialFromDb As RndvFmMat, aMaterialDTO As FormulationMaterialDTO)

        ''' <summary>
        ''' Updates Material Attribute
        ''' </summary>
        ''' <param name="aAttributeFromDb">Attributes from DB</param>
        ''' <param name="aAttributeDTO">Attributes from client</param>
        Sub Update(aAttributeFromDb As RndvFmMatAu, aAttributeDTO As FormulationAttributeDTO)

        ''' <summary>
        ''' Saves Material Attribute
        ''' </summary>
        ''' <param name="aAttributeDTO">Attributes from client</param>
        Sub Save(aAttributeDTO As FormulationAttributeDTO)
    End Interface
End Namespace
