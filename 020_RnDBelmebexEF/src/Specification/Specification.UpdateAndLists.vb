' Updates a specification from a new and an old DTO pair and serves lists of specification types,
' current specification headers and paged, filtered specification searches. Update drives the
' write path: standard properties, attributes, info cards and access rights first, then the
' material, approvals when the type changes, and ad hoc approval configuration. Each step receives
' both the new and the old DTO, so it can work from the differences. The two filtered searches
' share one stored procedure and read the total count from its first row.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Belmebex.EF.Core
Imports RnD.Belmebex.EF.Infocard
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Common.Attributes.Aspects
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Customizations.Interfaces
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Belmebex.EF.Material
Imports RnD.Common.Enums
Imports System.Data.Entity

Namespace Specification
Partial Public Class Specification
    Inherits RnD.BusinessLayer.EF.Base.BusinessObject
    Implements ISpecification

#Region "Candidates for aspects"
    <TrackBusinessObjectChangesUpdate()>
    Public Sub Update(aNewSpecification As SpecificationFullDTO, aOldSpecification As SpecificationFullDTO) Implements ISpecification.Update
        UpdateStandardProperties(aNewSpecification, aOldSpecification)
        'Every time you update header, you MUST send also the attributes.
        Attributes.UpdateAttributes(aNewSpecification, aOldSpecification)
        ' Info cards are updated only when the new DTO carries at least one card, so a null or
        ' empty list leaves the stored cards as they are.
        If aNewSpecification.InfoCards IsNot Nothing AndAlso aNewSpecification.InfoCards.Any Then
            SpecificationInfoCards.UpdateInfoCards(aNewSpecification.InfoCards.ToList, aOldSpecification.InfoCards.ToList, aNewSpecification.ID, aNewSpecification)
        End If
        AccessRights.UpdateAccessRights(aNewSpecification, aOldSpecification)
        ' The stored row for this ID and version is looked up once and reused below for the
        ' material update, the approval copy and the ad hoc approval flag.
        Dim lDBSpecification = Session.Context.RndvSp.FindFast(Session.Context, aNewSpecification.ID, aNewSpecification.Version)
        ' The material is updated only when both the new and the old DTO carry one.
        If aNewSpecification.Material IsNot Nothing AndAlso aOldSpecification.Material IsNot Nothing Then
            ' Both material plant lists are saved and swapped for the specification-level Plants
            ' while UpdateMaterial runs, then restored afterwards, so the caller's DTOs keep their
            ' own material plant lists.
            Dim lEditableInSPPlantsIDs = aNewSpecification.Material.Plants
            Dim lEditableInSPPlantsIDsOld = aOldSpecification.Material.Plants
            aNewSpecification.Material.Plants = aNewSpecification.Plants
            aOldSpecification.Material.Plants = aOldSpecification.Plants
            ' This is the material whose MA_VALUE equals the stored specification's SP_VALUE.
            Dim lImportedSP = Session.Context.RndvMaterial.SingleOrDefault(Function(s) s.MA_VALUE.Equals(lDBSpecification.SP_VALUE))
            ' For materials whose source is "ELRIVEL", the description always comes from the stored
            ' specification and overrides any edited value.
            If lImportedSP.MA_SOURCE.Equals("ELRIVEL") Then
                aNewSpecification.Material.Description = lDBSpecification.DESCRIPTION
            End If
            Material.UpdateMaterial(aNewSpecification.Material, aOldSpecification.Material, lDBSpecification)
            aNewSpecification.Material.Plants = lEditableInSPPlantsIDs
            aOldSpecification.Material.Plants = lEditableInSPPlantsIDsOld
        End If
        ' On a change of specification type, every approval row stored under the old ID and
        ' version is removed before CopySpApprovalsFromStype rebuilds the approvals from the
        ' stored row.
        If aNewSpecification.SP_Type <> aOldSpecification.SP_Type AndAlso lDBSpecification IsNot Nothing Then
            Dim lApporvalsOfOldSpecificationType = Session.Context.RndvSpSsApproval.Where(Function(x) x.SP = aOldSpecification.ID.Value AndAlso x.SP_VERSION = aOldSpecification.Version.Value).ToList()
            For Each lApprovals In lApporvalsOfOldSpecificationType
                Session.Context.RndvSpSsApproval.Remove(lApprovals)
            Next
            CopySpApprovalsFromStype(lDBSpecification)
        End If

        ' The approval configuration is rewritten only when both lists are present and
        ' ApprovalsListChanged reports a change. The stored row is then marked as having an ad hoc
        ' approval.
        If aNewSpecification.ConfigApprovals IsNot Nothing AndAlso aOldSpecification.ConfigApprovals IsNot Nothing Then
            If SpecApproverUtils.ApprovalsListChanged(aNewSpecification.ConfigApprovals.ToList, aOldSpecification.ConfigApprovals.ToList) Then
                Dim lSPID = aOldSpecification.ID.Value
                Dim lSPVersion = aOldSpecification.Version.Value
                UpdateApprovalConfiguration(lSPID, lSPVersion, aNewSpecification.ConfigApprovals.ToList, aOldSpecification.ConfigApprovals.ToList)
                lDBSpecification.HAS_ADHOC_APPROVAL = NullableBool.TRUE
            End If
        End If
    End Sub

    <TrackBusinessObjectChangesUpdate()>
    Public Sub UpdateStandardProperties(aNewSpecification As SpecificationFullDTO, aOldSpecification As SpecificationFullDTO) Implements ISpecification.UpdateStandardProperties
        ' Validation runs before the comparison, so it applies even when nothing has changed.
        Validate(aNewSpecification, aOldSpecification)


        ' The comparer is configured for SpecificationFullDTO. UpdateSpecification runs only when
        ' it finds at least one difference, so an unchanged DTO pair causes no write.
        Dim comparer As CompareLogic = RnD.BusinessLayer.EF.Utilities.CompareObjectsUtils.GetObjectComparer(GetType(SpecificationFullDTO))
        Dim lCompare As ComparisonResult = comparer.Compare(aNewSpecification, aOldSpecification)
        If lCompare.Differences.Any Then
            UpdateSpecification(aNewSpecification, aOldSpecification)
        End If
    End Sub
#End Region

    Public Function GetSpecificationTypes() As List(Of SpecificationTypeDTO) Implements RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecification.GetSpecificationTypes
        Dim lResult = New List(Of SpecificationTypeDTO)
        ' Only active types are returned, ordered by STYPE_VALUE, and each is mapped to its DTO.
        For Each lStype In Session.Context.RndvStype.Where(Function(x) x.ACTIVE = NullableBool.True).OrderBy(Function(x) x.STYPE_VALUE).ToList
            lResult.Add(SpecificationTypeAssembler.Map(lStype))
        Next
        Return lResult
    End Function

    Public Function GetSpecifications() As IEnumerable(Of SpecificationHeaderDTO) Implements ISpecification.GetSpecifications
        ' Only rows with no EFFECTIVE_TILL value are listed. ToList runs the query here, before
        ' the result is returned.
        Dim lSpecifications = Session.Context.RndvSp.
            Where(Function(x) x.EFFECTIVE_TILL Is Nothing).
            Select(SpecificationAssembler.RndvSp_HeaderDto).ToList().AsEnumerable()
        Return lSpecifications
    End Function

    Public Function GetSpecificationsFiltered(aODataQueryOptions As ODataQueryOptions(Of SpecificationDescribedKeysDTO)) As ODataResult(Of SpecificationDescribedKeysDTO) Implements RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecification.GetSpecificationsFiltered
        Dim lQueryParams = GetProcedureArguments(aODataQueryOptions)
        ' The OData options are turned into the procedure's filter and paging arguments. This
        ' search passes True as the second argument and GetSpecificationsWithVersionFiltered
        ' passes False.
        Dim lDBResult = Session.Context.RndprGetSpecificationsWithVersionFiltered(lQueryParams.Filter, True, lQueryParams.SearchInStatusDescription, lQueryParams.DbPref, lQueryParams.Top, lQueryParams.Skip).ToList()
        Dim lFullResult = lDBResult.Select(Function(x) New SpecificationDescribedKeysDTO With {.ID = x.SP, .Version = x.SP_VERSION, .SpecificationValue = x.SP_VALUE, .Description = x.DESCRIPTION_MAIN, .SpecificationStatus = x.SS_DESC, .SpecificationStatusColor = x.SS_COLOR}).ToList()
        Dim lCount As Integer = 0
        ' SpecCount is read from the first returned row, so an empty result gives a count of 0.
        If lDBResult.Count > 0 Then lCount = lDBResult(0).SpecCount
        Return New ODataResult(Of SpecificationDescribedKeysDTO) With {.Count = lCount, .Results = lFullResult}
    End Function

    Public Function GetSpecificationsWithVersionFiltered(aODataQueryOptions As ODataQueryOptions(Of SpecificationDescribedKeysDTO)) As ODataResult(Of SpecificationDescribedKeysDTO) Implements RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecification.GetSpecificationsWithVersionFiltered
        Dim lQueryParams = GetProcedureArguments(aODataQueryOptions)
        Dim lDBResult = Session.Context.RndprGetSpecificationsWithVersionFiltered(lQueryParams.Filter, False, lQueryParams.SearchInStatusDescription, lQueryParams.DbPref, lQueryParams.Top, lQueryParams.Skip).ToList()
        ' This mapping also fills MaterialBaseUnit from BASE_UOM, which GetSpecificationsFiltered
        ' leaves unset.
        Dim lFullResult = lDBResult.Select(Function(x) New SpecificationDescribedKeysDTO With {.ID = x.SP, .Version = x.SP_VERSION, .SpecificationValue = x.SP_VALUE, .Description = x.DESCRIPTION_MAIN, .MaterialBaseUnit = x.BASE_UOM, .SpecificationStatus = x.SS_DESC, .SpecificationStatusColor = x.SS_COLOR}).ToList
        Dim lCount As Integer = 0
        If lDBResult.Count > 0 Then lCount = lDBResult(0).SpecCount
        Return New ODataResult(Of SpecificationDescribedKeysDTO) With {.Count = lCount, .Results = lFullResult}
    End Function


End Class
End Namespace
