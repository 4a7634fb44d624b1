' Declares the component-declaration and nutritional-calculation contracts for a specification
' version. IComponentDeclaration has three entry points. GetComponents works from spec and
' version. GetComponentDeclarationBillOfMaterialExplosion returns the exploded structure.
' GetComponentDeclarationFromBillOfMaterialExplosion starts from a BillOfMaterialExplosionItemDTO,
' the same type that IBillOfMaterialExplosion.Explode returns. The two configuration interfaces
' expose read-only settings and a per-version IsRelevantToRegulatoryRollUp check.
Imports System
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Enums

Namespace Belmebex.BillOfMaterial

    Public Interface IComponentDeclaration
        ''' <summary>
        ''' aCalculationDate defaults to Nothing, and cross-contaminant checking defaults to False.
        ''' </summary>
        Function GetComponents(aSP As Decimal, aVersion As Decimal, aComponentLevel As ComponentLevel,
                               aFormat As String, Optional aCalculationDate As DateTimeOffset? = Nothing, Optional aCheckForCrossContaminants As Boolean = False) As ComponentDeclarationDTO

        Function GetComponentDeclarationBillOfMaterialExplosion(aSP As Decimal, aVersion As Decimal,
                                                                aComponentLevel As ComponentLevel, aFormat As String,
                                                                Optional aCalculationDate As DateTimeOffset? = Nothing) As ComponentDeclarationBillOfMaterialDTO

        ''' <summary>
        ''' Returns the same DTO as GetComponents but starts from an existing explosion item. The
        ''' info card is optional and defaults to Nothing.
        ''' </summary>
        Function GetComponentDeclarationFromBillOfMaterialExplosion(aBillOfMaterialExplosionItem As BillOfMaterialExplosionItemDTO, aSP As Decimal, aVersion As Decimal,
                                                                    aComponentLevel As ComponentLevel, aFormat As String,
                                                                    Optional aCalculationDate As DateTimeOffset? = Nothing,
                                                                    Optional aCheckForCrossContaminants As Boolean = False,
                                                                    Optional aInfoCard As InfoCardFullDTO = Nothing) As ComponentDeclarationDTO

        ''' <summary>
        ''' The validation result comes back as its own DTO, and it takes a different context type
        ''' from Reconstitute.
        ''' </summary>
        Function CanReconstitute(aContext As ComponentListDataContextDTO) As ReconstitutionValidationResultDTO

        Function Reconstitute(aContext As ReconstitutionContextDTO) As ComponentListComponentsDTO

        ''' <summary>
        ''' Returns a flat list of components for one formulation material.
        ''' </summary>
        Function BuildFormulationRolledupComponentsForLevel(aMaterial As FormulationMaterialDTO) As List(Of ComponentFullDTO)

        ''' <summary>
        ''' Takes one context DTO and returns the same components DTO type as Reconstitute.
        ''' </summary>
        Function ExplodeComponent(aContext As ExplodeComponentDataContextDTO) As ComponentListComponentsDTO

        ''' <summary>
        ''' Recalculates Components that are on Level 0 and Level 2 based on Parent Component Amount (if given)
        ''' </summary>
        ''' <remarks>If Parent Component Amount is not given, reference weight or volume is set by default to 1</remarks>
        Function RecalculateComponents(aComponents As List(Of ComponentFullDTO), aFormat As String) As List(Of ComponentFullDTO)

    End Interface

    ''' <summary>
    ''' The Format and ComponentLevel properties mirror the aFormat and aComponentLevel parameters
    ''' of IComponentDeclaration, next to the spec and bom headers.
    ''' </summary>
    Public Interface IComponentDeclarationConfiguration
        ReadOnly Property SpecificationHeader As SpecificationHeaderDTO
        ReadOnly Property BillOfMaterialHeader As BillOfMaterialHeaderDTO
        ReadOnly Property Format As String
        ReadOnly Property ComponentLevel As ComponentLevel

        Function IsRelevantToRegulatoryRollUp(aSP As Decimal, aVersion As Decimal) As Boolean
    End Interface

    ''' <summary>
    ''' The nutritional counterpart uses PPSGLevel in place of ComponentLevel and a single
    ''' Specification decimal instead of header DTOs.
    ''' </summary>
    Public Interface INutritionalConfiguration
        ReadOnly Property Specification As Decimal

        Function GetNutritionalParameterProfileGrid(aSP As Decimal, aVersion As Decimal) As NutritionalGridConfigurationDTO
        Function IsRelevantToRegulatoryRollUp(aSP As Decimal, aVersion As Decimal) As Boolean

        ReadOnly Property PPSGLevel As PPSGLevel
    End Interface

    Public Interface INutritionalCalculation
        ''' <summary>
        ''' The PPSG level is passed explicitly, and the calculation date is optional as in
        ''' GetComponents.
        ''' </summary>
        Function CalculateNutritionalValues(aSP As Decimal, aVersion As Decimal, aPPSGLevel As PPSGLevel,
                                            Optional aCalculationDate As DateTimeOffset? = Nothing) As NutritionalCalculationResultDTO
    End Interface

End Namespace
