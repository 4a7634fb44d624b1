' Creates a new specification at version 1, together with its material and its context-key row.
' The method first refuses duplicates, then reuses or creates the material the specification
' refers to. Next it takes a fresh specification ID and builds the full specification. Last, it
' stores the context keys and copies them onto the returned DTO. The frame lookup, material,
' sequence ID and context row are all read or written through the shared Session.Context, so they
' happen within the same context.
Imports System.Data.Entity.Core.Common.CommandTrees.ExpressionBuilder
Imports System.Data.Entity.Migrations
Imports System.Linq.Expressions
Imports System.Runtime.InteropServices
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ContextKeys
Imports RnD.BusinessLayer.EF.Extension_Methods
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Assemblers
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Common
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Common.Helpers
Imports RnD.Common.Logger
Imports RnD.Common.Enums
Imports RnD.Belmebex.EF.Material
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Belmebex.EF.Extension_Methods
Imports RnD.Belmebex.EF.Belmebex.Composition
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Belmebex.EF.Belmebex.FNT
Imports RnD.Belmebex.EF.Belmebex.Material
Imports RnD.Belmebex.EF.Belmebex.Process
Imports KellermanSoftware.CompareNetObjects
Imports KellermanSoftware.CompareNetObjects.TypeComparers
Imports RnD.Model.EF
Imports RnD.Model.EF.CustomExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Belmebex.Attributes
Imports RnD.Belmebex.EF.Belmebex.Translation
Imports RnD.Belmebex.EF.Belmebex.Resource

Namespace Specification
Partial Public Class Specification
    Inherits BusinessObject
    Implements ISpecification

#Region " Internal Methods "

    ''' <summary>
    ''' aParams is changed in place: its SpecificationId and SpecificationVersion are overwritten
    ''' before it is passed on to CreateFullSpecification, so the caller sees the new ID afterwards.
    ''' </summary>
    Private Function CreateInternal(aParams As InitializerStub, aCreationObject As CreateSpecificationDTO,
                                    Optional aInfoCards As ICollection(Of InfoCardStub) = Nothing) As SpecificationFullDTO

        Dim lCreatedSpecification As New SpecificationFullDTO
        ' The frame is found from the template, template version and context carried in aParams,
        ' and it is only used later, when the full specification is built.
        Dim lFrame = Session.Context.RndvFr.FindFast(Session.Context, aParams.Template, aParams.TemplateVersion, aParams.Context)

        'Before first update, check if ID and 'Version 1' specification already exists.
        If (Not SpecCanBeCreated(aCreationObject)) Then Throw New BusinessException(GetTranslatedException("SpecificationExists"))

        ' Materials are matched by MA_VALUE alone, so a second specification on the same material
        ' value reuses that material row instead of adding another.
        Dim lMaterial = Session.Context.RndvMaterial.FirstOrDefault(Function(ma) ma.MA_VALUE = aCreationObject.MaterialValue)

        ' This guarantees a non-null list when a new material is created; when the material
        ' already exists, the list is replaced below.
        aCreationObject.Translations = If(aCreationObject.Translations IsNot Nothing, aCreationObject.Translations, New List(Of TranslationDTO))

        Dim lCreatedMaterial As MaterialDTO

        If lMaterial Is Nothing Then
            lCreatedMaterial = Material.CreateMaterial(aCreationObject.MaterialValue, aCreationObject.MaterialDescription)
            ' The created DTO is mapped onto an entity, which is tagged as a specification
            ' material and added to the context.
            lMaterial = MaterialAssembler.MapDto(lCreatedMaterial, lMaterial)
            lMaterial.WHAT = EnumExtensions.GetDescription(What.Spec)
            Session.Context.RndvMaterial.AddFast(Session.Context, lMaterial)
        Else
            Dim getAvailableTranslations As List(Of RndvMaterialLang) = Session.Context.RndvMaterialLang.Where(Function(x) x.MA = lMaterial.MA).ToList()
            ' For an existing material, any translations the caller supplied are discarded and
            ' rebuilt from the translations already stored for that material.
            aCreationObject.Translations = UpdateTranslations(getAvailableTranslations)
        End If

        Dim lContext = aCreationObject.Context
        ' Context keys are picked by Sequence: 1 chemistry, 2 family, 3 delivery condition, 4
        ' foreign, 5 customer specification, matching SP_KEY1 to SP_KEY5 in the query below.
        Dim lChemistryKey = aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 1).Value
        Dim lFamilyKey = aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 2).Value
        Dim lDeliveryConditionKey = aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 3).Value
        Dim lForeignKey = aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 4).Value
        Dim lCustomerSpecificationKey = aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 5).Value
        ' This is a second duplicate check, by content rather than by ID: the same material,
        ' context and all five keys count as an existing specification, even under a different ID.
        Dim lSpecifications = Session.Context.RndvSpContext.Where(Function(spContext) spContext.MA = lMaterial.MA AndAlso
                                                                spContext.CONTEXT = lContext AndAlso
                                                                spContext.SP_KEY1 = lChemistryKey AndAlso
                                                                spContext.SP_KEY2 = lFamilyKey AndAlso
                                                                spContext.SP_KEY3 = lDeliveryConditionKey AndAlso
                                                                spContext.SP_KEY4 = lForeignKey AndAlso
                                                                spContext.SP_KEY5 = lCustomerSpecificationKey).ToList()

        If lSpecifications.Any() Then
            Throw New BusinessException(GetTranslatedException("SpecificationExists"))
        End If

        ' The ID comes from the RndvSp sequence, and a newly created specification always starts
        ' at version 1.
        aParams.SpecificationId = SequenceGenerator.GetSequence(Of RndvSp)()
        aParams.SpecificationVersion = 1

        lCreatedSpecification = CreateFullSpecification(aParams, lFrame, lMaterial, aCreationObject,
                                                        aInfoCards)

        ' The context row is built from the created specification's own ID, version and context
        ' rather than from the request, so it matches what was actually stored.
        Dim initializeContext = SpecificationContexts.InitializeContext(lCreatedSpecification.ID.Value,
                                                                        lCreatedSpecification.Version.Value,
                                                                        lCreatedSpecification.Context,
                                                                        lMaterial.MA, aCreationObject.ContextKeys)
        Dim lContextKey = SpecificationContexts.AddContext(initializeContext)

        ' The returned DTO takes its keys from the stored context row, not from
        ' aCreationObject.ContextKeys.
        lCreatedSpecification.ContextKey1 = lContextKey.SP_Key1
        lCreatedSpecification.ContextKey2 = lContextKey.SP_Key2
        lCreatedSpecification.ContextKey3 = lContextKey.SP_Key3
        lCreatedSpecification.ContextKey4 = lContextKey.SP_Key4
        lCreatedSpecification.ContextKey5 = lContextKey.SP_Key5

        Return lCreatedSpecification
    End Function
#End Region

End Class
End Namespace
