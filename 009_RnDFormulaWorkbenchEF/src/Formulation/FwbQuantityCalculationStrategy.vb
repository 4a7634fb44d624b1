' Fulfils the BoM explosion quantity-calculation contract as a session-bound business object whose
' only method has an empty body, so explosion items pass through unchanged.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model.EF

''' <summary>
''' Quantity calculation strategy for the BoM explosion; it does not calculate quantities.
''' </summary>
Namespace Formulation

  Public Class FwbQuantityCalculationStrategy
    Inherits BusinessObject
    Implements IBoMExplosionQuantityCalculationStrategy

    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Returns at once; neither argument is read or checked, so a null root item or base quantity
    ''' raises nothing here.
    ''' </summary>
    Public Sub CalculateQuantities(ByVal aRootExplosionItem As BillOfMaterialExplosionItemDTO, ByVal aBaseQuantity As QuantityDTO) Implements IBoMExplosionQuantityCalculationStrategy.CalculateQuantities
    End Sub

  End Class

End Namespace
