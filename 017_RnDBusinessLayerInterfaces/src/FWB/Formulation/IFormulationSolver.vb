' Declares loading default solver settings into a request and running a non-linear optimization
' that returns a FormulationOptimizationResultDTO.
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model

Namespace FWB.Formulation
    Public Interface IFormulationSolver
        Function LoadDefaulSolverSettings(aRequest As RequestFullDTO) As RequestFullDTO
        Function OptimizeWithNonLinearSolver(aRequest As RequestFullDTO) As FormulationOptimizationResultDTO
    End Interface
End Namespace
