' Holds one calculation formula of a layout, keyed by layout, layout version and parameter. Its
' optional Sequence fills the IDTOWithSequence contract, so shared sequence-based code can order
' it.
Namespace FWB.Model
    Public Class FormulationLayoutDetailFormulaDTO
        Implements RnD.BusinessLayer.Interfaces.Model.Interfaces.IDTOWithSequence
        Public Property Layout As Decimal
        Public Property LayoutVersion As Decimal
        Public Property Sequence As Decimal? Implements RnD.BusinessLayer.Interfaces.Model.Interfaces.IDTOWithSequence.Sequence
        Public Property ParameterID As Decimal
        Public Property ParameterSequence As Decimal
        Public Property CalculationFormula As String
    End Class
End Namespace
