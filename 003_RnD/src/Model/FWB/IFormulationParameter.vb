' Formulation parameter that adds a header, solver bounds and a solver objective to the shared
' base.
Imports RnD.Common

Namespace Model.FWB
  Public Interface IFormulationParameter
    Inherits IFormulationParameterBase

    ReadOnly Property Header As String

    Property MinTotalForSolver As Double?
    Property MaxTotalForSolver As Double?

    Property SolverObjective As String
  End Interface
End Namespace
