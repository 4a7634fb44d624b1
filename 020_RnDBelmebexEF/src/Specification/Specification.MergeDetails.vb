' Builds and merges the detail parts of a specification DTO: attributes, material, plant
' locations, info cards, access rights and assigned specs. CreateSpecificationDetails fills a DTO
' from a specification entity and its material. MergeSourceIntoTargetSpecification copies details
' from a source DTO into the target reached through an ISpecificationDetailsProvider, and the
' OnCopy variant then also copies base unit fields and material attributes. The plant and
' material-attribute merges only add rows the target lacks, queuing new RndvMaterialLo and
' RndvMaterialAu entities on the session context with AddFast, and nothing here saves them.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF
Imports RnD.Belmebex.EF.Alerts
Imports RnD.Belmebex.EF.CostingTargets
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Belmebex.EF.Utils
Imports RnD.Belmebex.EF.Material
Imports RnD.Belmebex.EF.Msds
Imports RnD.Belmebex.EF.NutritionFacts
Imports RnD.Belmebex.EF.Specification.Utils
Imports RnD.Belmebex.EF.SpecificationCosting
Imports RnD.Belmebex.EF.SpecificationWorkflow
Imports RnD.Belmebex.EF.Specification.SpecificationBulkMaterials
Imports RnD.Belmebex.EF.Specification.SpecificationComponents
Imports RnD.Belmebex.EF.Specification.SpecificationFunctionalVolume
Imports RnD.Belmebex.EF.Specification.SpecificationLocations
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports AutoMapper
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Services
Imports RnD.Common.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Costing
Imports RnD.Belmebex.EF.Reports
Imports RnD.Belmebex.EF.Specification.Actions
Imports RnD.Belmebex.EF.Update
Imports RnD.BusinessLayer.Interfaces.Belmebex.Query
Imports RnD.Belmebex.EF.IV
Imports System.Data.Entity
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports System.Transactions
Imports EntityUtil = RnD.Belmebex.EF.Specification.Utils.SpecBusinessEntityUtils
Imports RnD.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Belmebex.EF.Specification.Utils.SpecBusinessEntityUtils
Imports Metalogic.Expression
Imports RnD.Customizations.Interfaces
Imports RnD.Belmebex.EF.Utils.ELRIVELUtil
Imports RnD.Belmebex.EF.Resources
Imports RnD.Belmebex.EF.InfoCards
Imports RnD.BusinessLayer.Interfaces.Packaging
Imports RnD.Belmebex.EF.PackagingVariation

Namespace Specification
Partial Public Class Specification
  Inherits BusinessObject
  Implements ISpecification

#Region "Private methods"


  ''' <summary>
  ''' Fills aSpecDTO in place and returns that same instance, so callers may ignore the return
  ''' value; aMaterial is dereferenced for MA and must not be Nothing.
  ''' </summary>
  Private Function CreateSpecificationDetails(aSpecification As RndvSp, aSpecDTO As SpecificationFullDTO, aMaterial As RndvMaterial, aContextKeys As List(Of ContextKeyDTO), aParams As InitializerStub, Optional aInfoCards As ICollection(Of InfoCardStub) = Nothing) As SpecificationFullDTO
    With aSpecDTO
      'attributes
      .Attributes = Me.Attributes.AddAttributes(aSpecification, aSpecification.RndvFr, aContextKeys)

      .Material = MaterialAssembler.Map(aMaterial)
      .MaterialId = aMaterial.MA

      ' Without supplied cards, info cards are initialized from aParams with ModifyFlag.All; a
      ' supplied collection skips that initialization and is turned into details as given.
      Dim infoCards As ICollection(Of InfoCardStub)
      If aInfoCards Is Nothing Then
        infoCards = Me.SpecificationInfoCards.InitializeDetails(aParams, ModifyFlag.All, Nothing)
      Else
        infoCards = aInfoCards
      End If
      ' The created details are exposed through AsQueryable over the in-memory result.
      .InfoCards = Me.SpecificationInfoCards.CreateDetails(infoCards).AsQueryable
      Return aSpecDTO
    End With
  End Function

#End Region

#Region "Spec Details"


  ''' <summary>
  ''' Steps run in a fixed order: attributes, plants (conditional), info cards, access rights, then
  ''' assigned specs; each merge reads target data through the provider rather than the local DTO
  ''' alone.
  ''' </summary>
  Private Function MergeSourceIntoTargetSpecification(aTargetSpecificationProvider As ISpecificationDetailsProvider, aSourceSpecification As SpecificationFullDTO) As SpecificationFullDTO

    'attributes
    Dim targetSpecification As SpecificationFullDTO = aTargetSpecificationProvider.GetSpecificationDTO()
    ' The merged attributes replace the target's attribute collection outright rather than being
    ' appended.
    targetSpecification.Attributes = Me.Attributes.MergeSpecificationAttributes(aSourceSpecification, aTargetSpecificationProvider)

    ' Plant locations are merged only when the target material's source is "ELRIVEL"; for any other
    ' source the target's Plants are left as they are.
    If targetSpecification IsNot Nothing AndAlso targetSpecification.Material IsNot Nothing AndAlso targetSpecification.Material.MaterialSource = "ELRIVEL" Then
      targetSpecification.Plants = MergeSpecificationPlants(aSourceSpecification, aTargetSpecificationProvider)
    End If

    'infocards
    Me.SpecificationInfoCards.MergeSpecificationInfoCards(aSourceSpecification, aTargetSpecificationProvider)


    ' Access rights and assigned specs are merged into the DTO from a fresh GetSpecificationDTO
    ' call, not the local targetSpecification variable.
    MergeSpecificationAccessRights(aSourceSpecification, aTargetSpecificationProvider.GetSpecificationDTO)

    MergeAssignedSpecs(aSourceSpecification, aTargetSpecificationProvider.GetSpecificationDTO)

    Return targetSpecification
  End Function

  ''' <summary>
  ''' Runs the general merge first, then copies base units and material attributes; both of those
  ''' look up source rows by aSourceSpecification.ID, so ID must have a value.
  ''' </summary>
  Private Function MergeSourceIntoTargetSpecificationOnCopy(aTargetSpecificationProvider As ISpecificationDetailsProvider, aSourceSpecification As SpecificationFullDTO) As SpecificationFullDTO
    Dim targetSpecification As SpecificationFullDTO = MergeSourceIntoTargetSpecification(aTargetSpecificationProvider, aSourceSpecification)

    Me.MergeMaterialUnitOfMeasurement(aSourceSpecification, aTargetSpecificationProvider)
    Me.MergeMaterialAttributes(aSourceSpecification, aTargetSpecificationProvider)
    Return targetSpecification
  End Function

  Private Function MergeSpecificationPlants(aSourceSpecification As SpecificationFullDTO, aTargetSpecProvider As ISpecificationDetailsProvider) As List(Of LocationHeaderDTO)
    ' The source material is matched by MA_VALUE equal to the source's SpecificationValue; First
    ' throws if no material matches.
    Dim sourceMa = (From ma In Me.Session.Context.RndvMaterial Where ma.MA_VALUE = aSourceSpecification.SpecificationValue).First

    Dim sourcePlants As List(Of RndvMaterialLo) = (From plant In Me.Session.Context.RndvMaterialLo Where plant.MA = sourceMa.MA).ToList

    Dim addedPlants As New List(Of LocationHeaderDTO)

    ' Source plants are compared to the target's locations by LO. For example, source plants 10
    ' and 20 against a target holding 20 add only plant 10.
    Dim targetPlants = aTargetSpecProvider.GetMaterialLocations()

    For Each sourcePlant In sourcePlants
      If Not targetPlants.Any(Function(x) x.LO = sourcePlant.LO) Then

        addedPlants.Add(New LocationHeaderDTO() With
                        {
                          .ID = sourcePlant.LO,
                          .LocationType = sourcePlant.RndvLo.LO_TYPE,
                          .Description = sourcePlant.RndvLo.DESCRIPTION,
                          .ShortDescription = sourcePlant.RndvLo.SHORT_DESC
                        }
                       )

        ' The new row ties the source plant's LO to the target material id, with its text flags
        ' set to empty strings rather than copied from the source row.
        Dim plantSpec As RndvMaterialLo = New RndvMaterialLo() With
                    {
                      .MA = aTargetSpecProvider.GetSpecificationDTO.MaterialId,
                      .LO = sourcePlant.LO,
                      .RELEVENCY_TO_COSTING = "",
                      .BULK_MATERIAL = "",
                      .ITEM_CATEGORY = "",
                      .COMPONENT_SCRAP_SYNC = ""
                    }

        ' AddFast only queues the row on the session context; it is persisted whenever the caller
        ' saves.
        Session.Context.RndvMaterialLo.AddFast(Me.Session.Context, plantSpec)
      End If
    Next

    ' Holds only newly added plants, and since the caller assigns it to Plants, the target's
    ' Plants then lists just those additions.
    Return addedPlants
  End Function

  Private Sub MergeMaterialUnitOfMeasurement(aSourceSpecification As SpecificationFullDTO, aTargetSpecProvider As ISpecificationDetailsProvider)
    ' The source material is reached through the RndvSpContext row of the source specification;
    ' First throws if that row is missing.
    Dim sourceSpecContext = (From x In Me.Session.Context.RndvSpContext Where x.SP = aSourceSpecification.ID.Value).First()
    Dim sourceMa = (From x In Me.Session.Context.RndvMaterial Where x.MA = sourceSpecContext.MA).FirstOrDefault()

    Dim targetMa = aTargetSpecProvider.GetNewMaterial()

    ' When the provider has no new material, the target's unit fields are left unchanged.
    If targetMa IsNot Nothing Then
      ' Base quantity, unit, conversion factor and to-unit are copied as a group from the source
      ' material.
      targetMa.BASE_QUANTITY = sourceMa.BASE_QUANTITY
      targetMa.BASE_UOM = sourceMa.BASE_UOM
      targetMa.BASE_CONV_FACTOR = sourceMa.BASE_CONV_FACTOR
      targetMa.BASE_TO_UNIT = sourceMa.BASE_TO_UNIT
    End If
  End Sub

  Private Sub MergeMaterialAttributes(aSourceSpecification As SpecificationFullDTO, aTargetSpecProvider As ISpecificationDetailsProvider)
    Dim sourceSpecContext = (From x In Me.Session.Context.RndvSpContext Where x.SP = aSourceSpecification.ID.Value).First
    Dim sourceAttributes = (From x In Me.Session.Context.RndvMaterialAu Where x.MA = sourceSpecContext.MA).ToList

    ' Attributes are matched by AU only, so a target attribute with the same AU but a different
    ' version is kept and not overwritten.
    Dim targetAttributes = aTargetSpecProvider.GetMaterialAttributes()

    Dim targetMA As Decimal = aTargetSpecProvider.GetSpecificationDTO.MaterialId
    Dim addedAttributes = New List(Of AttributeDTO)

    For Each sourceAttribute In sourceAttributes
      If Not targetAttributes.Any(Function(x) x.AU = sourceAttribute.AU) Then
        Dim addedAttribute As New AttributeDTO() With
            {
              .ID = sourceAttribute.AU,
              .ObjectVersion = sourceAttribute.AU_VERSION
            }

        addedAttributes.Add(addedAttribute)

        ' Each missing attribute is copied with its version, value and sequence, linked to the
        ' target material id read from the provider's DTO.
        Dim spAttribute = New RndvMaterialAu() With
          {
            .MA = targetMA,
            .AU = sourceAttribute.AU,
            .AU_VERSION = sourceAttribute.AU_VERSION,
            .VALUE = sourceAttribute.VALUE,
            .AUSEQ = sourceAttribute.AUSEQ
          }

        Me.Session.Context.RndvMaterialAu.AddFast(Me.Session.Context, spAttribute)
      End If
    Next
  End Sub

#End Region

End Class
End Namespace
