' A formulation parameter whose value comes from a read-only calculation formula, with optional
' minimum and maximum totals and an objective for a solver.
Namespace Model.FWB
    Public Interface IFormulationCalculatedParameter
        Inherits IFormulationParameterBase

        ReadOnly Property CalculationFormula As String
        Property ValueS As String
        Property MinTotalForSolver As Double?
        Property MaxTotalForSolver As Double?
        Property SolverObjective As String

    End Interface
End Namespace
