' Carries the outcome of an optimization run: the solver status, a status text and the resulting
' full request.
Imports LorriVio.SolverWrapper.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model

Namespace FWB.Model
Public Class FormulationOptimizationResultDTO
    Public Property Status As LorriVioSolverStatus
    Public Property OptimizationStatus As String
    Public Property Request As RequestFullDTO
End Class
End Namespace
