' Bundles materials keyed by a Decimal, their component details and calculation results into one
' object with no behavior of its own.
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Namespace FWB.Model
    Public Class FormulationMaterialWithResultsDTO
        Public Property Materials As Dictionary(Of Decimal, FormulationMaterialDTO)
        Public Property ComponentDetails As IEnumerable(Of FormulationComponentDetailsDTO)
        Public Property CalculationResults As FwbCalculationsResultsDTO
    End Class
End Namespace
