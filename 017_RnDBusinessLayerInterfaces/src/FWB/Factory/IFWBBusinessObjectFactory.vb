' Exposes the formulation workbench business objects through one factory contract. Each read-only
' property returns one service interface, some serving formulation types and the rest serving
' formulations, so callers depend on the factory rather than on implementations.
Imports RnD.BusinessLayer.Interfaces.FWB.FormulationType
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation

Namespace FWB.Factory
    ''' <summary>
    ''' Defines interface of factory that creates business layer Formulation workbench objects
    ''' </summary>
    Public Interface IFWBBusinessObjectFactory

#Region "_FormulationType"
        ''' <summary>
        ''' Only getters are declared, so whether repeated reads return the same instance is left to
        ''' the implementation.
        ''' </summary>
        ReadOnly Property FormulationTypeAssignedLayouts As IFormulationTypeAssignedLayouts
        ReadOnly Property FormulationTypeFavorites As IFormulationTypeFavorites

#End Region

#Region "_Formulation"
        ReadOnly Property FormulationAssignedLayouts As IFormulationAssignedLayouts
        ReadOnly Property FormulationMaterials As IFormulationMaterials
        ReadOnly Property FormulaWorkbench As IFormulaWorkbench
        ReadOnly Property FormulationFavorites As IFormulationFavorites
        ReadOnly Property FormulationComponents As IFormulationMaterialComponents
        ReadOnly Property FormulationCompare As IFormulationCompare
        ReadOnly Property FormulationPrices As IFormulationPrices
        ''' <summary>
        ''' Returns the service that reads, saves and copies a request's bill of material header.
        ''' </summary>
        ReadOnly Property FormulationBomHeader As IFormulationBomHeader
        ReadOnly Property FormulationParameters As IFormulationMaterialParameters
        ReadOnly Property FormulationBuilder As IFormulationBuilder
        ReadOnly Property FormulationSolver As IFormulationSolver
#End Region

    End Interface
End Namespace
