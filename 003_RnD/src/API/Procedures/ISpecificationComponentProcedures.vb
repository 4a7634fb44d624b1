' Defines component operations for specifications. It looks up allergens and components to add,
' each by decimal id or by short description. It also provides three hooks for component rollup.
' The hooks take business-layer DTOs, an info card and an IComponentDeclarationGroupOperations
' custom function. The two rollup hooks return the same type they receive, so their result can
' stand in for the input in the next step.
Namespace API.Procedures
  Public Interface ISpecificationComponentProcedures
    Function GetAllergen(ByVal aAllergenId As Decimal) As Model.Belmebex.IAllergen
    Function GetAllergen(ByVal aShortDescription As String) As Model.Belmebex.IAllergen
    Function GetComponentToAdd(ByVal aComponentId As Decimal) As Model.ISpecificationComponent
    Function GetComponentToAdd(ByVal aShortDescription As String) As Model.ISpecificationComponent

    ''' <summary>
    ''' Runs after grouping on the full component list and its info card, and returns a flat list of
    ''' ComponentFullDTO. The custom function passed in carries the group operations.
    ''' </summary>
    Function ExecuteAfterComponentsGrouping(ByVal aCompList As BusinessLayer.Interfaces.Model.ComponentListFullDTO,
                                            ByVal aCustomFunction As IComponentDeclarationGroupOperations,
                                            ByVal aInfoCard As BusinessLayer.Interfaces.Model.InfoCardFullDTO) As List(Of BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO)

    ''' <summary>
    ''' Returns a ComponentListIntermediateRollup, the same type as aIntermediateRollup. Along with
    ''' the rollup it receives the contribution quantity, the sum of BOM items, the current BOM
    ''' explosion item and a unit string.
    ''' </summary>
    Function OnIntermediateRollup(ByVal aIntermediateRollup As BusinessLayer.Interfaces.Model.ComponentListIntermediateRollup,
                                  ByVal aContributionQuantity As Decimal,
                                  ByVal aSumofBomItems As Decimal,
                                  ByVal aCurrentBomExplosionItem As BusinessLayer.Interfaces.Model.BillOfMaterialExplosionItemDTO,
                                  ByVal aUnit As String,
                                  ByVal aInfoCard As BusinessLayer.Interfaces.Model.InfoCardFullDTO,
                                  ByVal aCustomFunction As IComponentDeclarationGroupOperations) As BusinessLayer.Interfaces.Model.ComponentListIntermediateRollup

    ''' <summary>
    ''' Counterpart for raw materials: it takes and returns IntermadiateComponents. Unlike the
    ''' intermediate hook, it receives no BOM item sum and no explosion item.
    ''' </summary>
    Function OnRawMaterialRollup(ByVal aCurrentComponents As BusinessLayer.Interfaces.Model.IntermadiateComponents,
                                 ByVal aContributionQuantity As Decimal,
                                 ByVal aUnit As String,
                                 ByVal aInfoCard As BusinessLayer.Interfaces.Model.InfoCardFullDTO,
                                 ByVal aCustomFunction As IComponentDeclarationGroupOperations) As BusinessLayer.Interfaces.Model.IntermadiateComponents
  End Interface
End Namespace
