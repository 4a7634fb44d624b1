' Builds a new specification record from a frame, a material and a creation request, queues it and
' its per-language descriptions in the Entity Framework context, and returns it mapped to a full
' DTO. CreateFullSpecification fills the record, inserts a creation event, adds the language rows,
' maps through the assemblers and hands the DTO to CreateSpecificationDetails. It then calls
' CopySpApprovalsFromStype, which reads the record's LC, LC_VERSION and STYPE, so these must be
' set before that call.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ContextKeys
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Common.Utils
Imports RnD.Customizations.Interfaces
Imports RnD.Customizations.Interfaces.Enums
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger

Namespace Specification
Partial Public Class Specification
    Inherits RnD.BusinessLayer.EF.Base.BusinessObject
    Implements ISpecification

    Private Function CreateFullSpecification(aParams As InitializerStub,
                                             aFrame As RndvFr,
                                             aMaterial As RndvMaterial,
                                             aCreationObject As CreateSpecificationDTO,
                                             Optional aInfoCards As ICollection(Of InfoCardStub) = Nothing) As SpecificationFullDTO
        Dim lRes As New SpecificationFullDTO

        Dim lSpec As New RndvSp With {
                .SP = aParams.SpecificationId.Value,
                .SP_VERSION = aParams.SpecificationVersion.Value
            }
        lSpec = GetSpecRecord(aParams, aFrame)

        lSpec.LC = aCreationObject.LifeCycle
        ' SingleOrDefault throws if more than one active lifecycle row has this LC; when none
        ' matches, LC is still set but the RndvLc navigation keeps what GetSpecRecord gave it.
        Dim lLC = MyBase.Session.Context.RndvLc.SingleOrDefault(Function(lc) lc.LC = aCreationObject.LifeCycle AndAlso lc.ACTIVE = NullableBool.True)
        If lLC IsNot Nothing Then
            lSpec.RndvLc = lLC
        End If

        lSpec.RndvFr = aFrame

        ' SpecificationType.Value throws if the request carries no type; an unknown type leaves
        ' STYPE as GetSpecRecord set it.
        Dim lSpecificationType = MyBase.Session.Context.RndvStype.SingleOrDefault(Function(stype) stype.STYPE = aCreationObject.SpecificationType.Value)
        If lSpecificationType IsNot Nothing Then
            lSpec.STYPE = lSpecificationType.STYPE
            lSpec.RndvStype = lSpecificationType
        End If

        lSpec.SP = aParams.SpecificationId.Value
        lSpec.SP_VALUE = aMaterial.MA_VALUE
        lSpec.MA = aMaterial.MA
        aParams.ShortDescription = aMaterial.MA_VALUE
        ' The localized main property wins unless it is null or empty, in which case the
        ' material's plain DESCRIPTION is used, e.g. a value of "" yields DESCRIPTION.
        Dim lDesc = aMaterial.GetValueOfPrivateProperty(mLocalizableMainProperty)
        lSpec.DESCRIPTION = If(lDesc IsNot Nothing AndAlso lDesc <> String.Empty, lDesc, aMaterial.DESCRIPTION)

        ' The event is inserted before WHAT is set and before the record is added to the context,
        ' with FR_VERSION passed as an extra key.
        MyBase.InsertEvent(lSpec, EventType.SpecificationCreated, {New CustomKeyValuePair(Of String, Object)("FR_VERSION", lSpec.FR_VERSION)})
        lSpec.WHAT = What.SpecificationCreated.GetDescription()
        MyBase.Session.Context.RndvSp.AddFast(MyBase.Session.Context, lSpec)

        Dim lSpecLangs As New List(Of RndvSpLang)
        ' The session's own language gets the same description as the record (lDesc or the
        ' material DESCRIPTION); any other language gets its first localized value, or an empty
        ' string when it has none.
        For Each lTransliation In aCreationObject.Translations
            Dim lLang = lTransliation.LocalizedProperties.FirstOrDefault()
            Dim lSpecLang = New RndvSpLang With {
                .SP = lSpec.SP,
                .SP_VERSION = lSpec.SP_VERSION,
                .LANG_ID = lTransliation.LanguageId,
                .DESCRIPTION = If(MyBase.Session.LanguageId = lTransliation.LanguageId, If(String.IsNullOrEmpty(lDesc), aMaterial.DESCRIPTION, lDesc), If(lLang IsNot Nothing, lLang.Value, String.Empty))
            }
            lSpecLangs.Add(lSpecLang)
        Next

        MyBase.Session.Context.RndvSpLang.AddRange(lSpecLangs)

        'Map main properties
        Dim lInitialSpec = Assembler.Map(lSpec)

        lRes = Assembler.Map(lInitialSpec)
        lRes.MaterialId = aMaterial.MA

        lRes.Material = MaterialAssembler.Map(aMaterial)

        lRes.AccessRight = AccessRight.FullAccess
        lRes.AccessRights = AccessRights.GetDefaultAccessRights().ToList()

        ' CreateSpecificationDetails returns the DTO to use, so the result is reassigned rather
        ' than assumed to be modified in place.
        lRes = CreateSpecificationDetails(lSpec, lRes, aMaterial, aCreationObject.ContextKeys, aParams, aInfoCards)

        CopySpApprovalsFromStype(lSpec)

        CheckNullable(lRes.ID)

        Return lRes
    End Function

    Private Sub CopySpApprovalsFromStype(aSpec As RndvSp)
        ' Collects the distinct source statuses of transitions in this lifecycle version that
        ' require sign-off; LC.Value and LC_VERSION.Value throw if the record has no lifecycle.
        Dim lSs = MyBase.Session.Context.RndvLcTr.Where(Function(lLcTr) lLcTr.LC = aSpec.LC.Value AndAlso lLcTr.VERSION = aSpec.LC_VERSION.Value AndAlso lLcTr.SIGNOFF_REQUIRED = NullableBool.Yes).
            Select(Function(lLcTr) lLcTr.SS_FROM).Distinct().ToList()
        ' Only approval rows of this specification type whose status is in that list are copied;
        ' Contains on the in-memory list becomes an IN filter in the query.
        Dim lSpecStypeApproval = MyBase.Session.Context.RndvStypeApproval.Where(Function(stype) stype.STYPE = aSpec.STYPE AndAlso lSs.Contains(stype.SS)).ToList()
        Dim lSaveNecessary As Boolean = False
        For Each lSsApproval In lSpecStypeApproval
            ' Each type-level row gives one specification-level row with the same SEQ, approvers
            ' and count; two rows for one status with different SEQ give two copies.
            Dim lSpApproval As New RndvSpSsApproval With {.SP = aSpec.SP, .SP_VERSION = aSpec.SP_VERSION, .SS = lSsApproval.SS, .SEQ = lSsApproval.SEQ,
                                                          .APPROVER_UP = lSsApproval.APPROVER_UP, .APPROVER_US = lSsApproval.APPROVER_US, .COUNT_UP = lSsApproval.COUNT_UP}
            MyBase.Session.Context.RndvSpSsApproval.AddFast(MyBase.Session.Context, lSpApproval)
            lSaveNecessary = True
        Next

        ' Logs only when at least one approval row was added.
        If lSaveNecessary Then
            Log.InfoFormat("Approvals configuration copied from RndvStypeApproval for specification '{0}'", aSpec.SP_VALUE)
        End If
    End Sub

End Class

End Namespace
