' Price entry of a formulation, identified by price type and plant, carrying the same solver
' bounds and objective shape as IFormulationParameter.
Imports RnD.Common

Namespace Model.FWB
  Public Interface IFormulationPrice
    Inherits IStandardCustomizationObject
    Inherits BaseTypes.IRootId
    Inherits ICustomizationObjectWithParent


    ReadOnly Property PriceType As Decimal
    ReadOnly Property PriceTypeDescription As String

    ReadOnly Property PlantLO As Decimal
    ReadOnly Property PlantContext As String

    Property MinTotalForSolver As Double?
    Property MaxTotalForSolver As Double?

    Property SolverObjective As String
  End Interface
End Namespace
