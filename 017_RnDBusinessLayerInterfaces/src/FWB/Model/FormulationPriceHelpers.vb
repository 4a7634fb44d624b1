' Builds blank FormulationPriceDTO instances for a given price header.
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common

Namespace FWB.Model
Public Class FormulationPriceHelpers
    ''' <summary>
    ''' Returns a new price with ID 0 and all five price values set to Nothing, so none of them
    ''' holds a value.
    ''' </summary>
    Public Shared Function GetAnEmptyFormulationPriceBasedOnAPriceDTO(aPriceHeaderDTO As PriceHeaderDTO) As FormulationPriceDTO
        Dim ret As New FormulationPriceDTO

        ret.ID = 0
        ret.Price = Nothing
        ret.Discount = Nothing
        ret.ContributedPrice = Nothing
        ret.ResolvedPrice = Nothing
        ret.RolledupPrice = Nothing

        Return ret
    End Function
End Class
End Namespace
