' Declares the bill-of-material contracts. IBillOfMaterial covers headers, items, layouts, saving
' and auditing. Three more interfaces cover explosion, implosion and a quantity strategy. Explode
' accepts an optional IBoMExplosionQuantityCalculationStrategy, so a caller can pass its own way
' of computing quantities over the exploded tree. Many members share a six-part key:
' specification, version, info card, card node, info field and field node.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Belmebex.BillOfMaterial

    Public Interface IBillOfMaterial
        ''' <summary>
        ''' Takes the full six-part key of one info field plus a plant id and returns a header DTO.
        ''' </summary>
        Function GetEmptyHeader(aSpecId As Decimal, aVersion As Decimal, aInfoCardId As Decimal,
           aInfoCardNodeNumber As Decimal, aInfoFieldId As Decimal, aInfoFieldNodeNumber As Decimal,
           aPlantId As Decimal) As BillOfMaterialHeaderDTO

        ''' <summary>
        ''' Takes one header key and a list of specification keys, so several specifications are
        ''' handled in a single call.
        ''' </summary>
        Function GetEmptyBomItems(aBomHeader As BillOfMaterialHeaderKeyDTO, aSpecList As List(Of SpecificationKeysDTO)) As List(Of EmptyBomItemResultDTO)

        Function GetLayoutsOfBomHeaderItems(aBomHeader As BillOfMaterialHeaderKeyDTO) As List(Of LayoutHeaderDTO)
        Function GetBomItemLayoutDetailsOfDefaultLayout(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As List(Of RnD.BusinessLayer.Interfaces.Model.LayoutDetailDTO)
        Function GetBomHeaderLayoutDetailsOfDefaultLayout(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As List(Of RnD.BusinessLayer.Interfaces.Model.BomHeaderLayoutDetailDTO)

        ''' <summary>
        ''' Nothing is returned, so the header DTO and the full bill-of-material DTO it belongs to
        ''' are passed together.
        ''' </summary>
        Sub AddBomHeader(aHeaderDto As BillOfMaterialHeaderDTO, iFullBomDto As BillOfMaterialFullDTO)

        ''' <summary>
        ''' The new bill comes first and the old one second, and the outcome is a Boolean.
        ''' </summary>
        Function UpdateBillOfMaterial(aNewBillOfMaterial As BillOfMaterialFullDTO, aOldBillOfMaterial As BillOfMaterialFullDTO) As Boolean
    Function IsBomInfofield(aSp As Decimal, aVersion As Decimal, aInfoCard As Decimal, aInfoCardNode As Decimal, aInfoField As Decimal, aInfoFieldNode As Decimal) As Boolean
    Function GetBomHeader(aSpecId As Decimal, aSpecVersion As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal, aInfoFieldId As Decimal, aInfoFieldNode As Decimal) As BillOfMaterialFullDTO
    
    ''' <summary>
    ''' aLocation is nullable, so a unit can be checked without a location.
    ''' </summary>
    Function IsUnitAllowedForMaterial(aMaterialId As Decimal, aMaterialSource As String, aLocation As Decimal?, aMaterialUoM As String) As Boolean
    ''' <summary>
    ''' Takes entity-framework entities rather than DTOs, the source info field first and the target
    ''' second.
    ''' </summary>
    Sub UpdateBomHeaderLayoutToCurrentVerion(aSourceInfoField As Global.RnD.Model.EF.RndvSpIi, aTargetInfoField As Global.RnD.Model.EF.RndvSpIi)
    Sub SetAuditMessage(aEntity As Global.RnD.Model.EF.RndvBomHeader, aAuditMessage As String)
    Sub SetItemAuditMessage(aEntity As Global.RnD.Model.EF.RndvBomItem, aAuditMessage As String)
    ''' <summary>
    ''' Results are keyed by string with untyped values. The key holds card and field nodes but no
    ''' card or field ids.
    ''' </summary>
    Function GetAuditParameters(aSp As Decimal, aSpVersion As Decimal, aIcNode As Decimal, aIiNode As Decimal, aLocationId As Decimal, aBomUsage As Decimal) As Dictionary(Of String, Object)

End Interface

    Public Interface IBillOfMaterialExplosion
        ''' <summary>
        ''' aAllowAnyExplosionDate defaults to Nothing, which for a Boolean is False.
        ''' </summary>
        Function Explode(aBillOfMaterialKey As BillOfMaterialExplosionParametersDTO, Optional aAlternativeCalculationStrategy As IBoMExplosionQuantityCalculationStrategy = Nothing, Optional aAllowAnyExplosionDate As Boolean = Nothing) As BillOfMaterialExplosionItemDTO
    End Interface

    Public Interface IBillOfMaterialImplosion
        ''' <summary>
        ''' Takes the spec value as a string rather than a decimal id, and alternatives are included
        ''' only when aIncludeAlternatives is passed as True.
        ''' </summary>
        Function Implode(aSpecValue As String, Optional aLocationId As Decimal? = Nothing, Optional aIncludeAlternatives As Boolean = False) As BillOfMaterialImplosionDTO
    End Interface


    Public Interface IBoMExplosionQuantityCalculationStrategy

        ''' <summary>
        ''' This is a Sub, so computed quantities can reach the caller only through the passed root
        ''' item tree or other side effects.
        ''' </summary>
        Sub CalculateQuantities(aRootExplosionItem As BillOfMaterialExplosionItemDTO, aBaseQuantity As Belmebex.Model.QuantityDTO)

    End Interface

End Namespace
