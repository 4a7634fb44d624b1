' Compares two specification versions section by section and returns the approval configuration of
' a specification. Plants, attributes and access rights are loaded for both specifications,
' compared with a CompareNetObjects CompareLogic from CompareObjectsUtils, and reduced to one
' Difference whose PropertyName names the section. A new, untouched Difference means nothing
' differed. Info cards and info fields are first paired by the matching helpers of
' SpecificationInfoCards and SpecificationInfoFields, and then each pair is compared and its
' difference flags are set.
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Patterns.Collections
Imports PostSharp.Patterns.Contracts
Imports RnD.BusinessLayer
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Belmebex.EF.Material
Imports System.Data.Entity
Imports Aspect = PostSharp.Aspects
Imports Patterns = PostSharp.Patterns

Namespace Specification
Partial Public Class Specification
    Inherits BusinessObject
    Implements ISpecification

#Region "Comparison"

#Region "Configurations"

    ''' <summary>
    ''' Plants come from the material of the RndvSpContext row that matches the id, the version and
    ''' the header's Context. If either specification has no such row, a BusinessException with a
    ''' translated message is thrown before any comparison.
    ''' </summary>
    <LightAspects.DebugLogger(LogArguments:=True, LogResult:=True, LogTime:=True)>
    Private Function CompareSpecificationPlants(ByVal aOriginalSpecId As Decimal, ByVal aOriginalSpecVersion As Decimal, ByVal aOriginalSpecHeader As SpecificationHeaderDTO, ByVal aComparedSpecId As Decimal, ByVal aComparedSpecVersion As Decimal, ByVal aComparedSpecHeader As SpecificationHeaderDTO) As Difference

        Dim lReturn As New Difference
        Dim lOriginalSpecPlants As List(Of Interfaces.Model.LocationHeaderDTO)
        Dim lComparedSpecPlants As List(Of Interfaces.Model.LocationHeaderDTO)

        Dim lOriginalSpeccontext = Session.Context.RndvSpContext.Where(Function(spcontext) spcontext.SP = aOriginalSpecId AndAlso spcontext.SP_VERSION = aOriginalSpecVersion AndAlso spcontext.CONTEXT = aOriginalSpecHeader.Context).FirstOrDefault
        If lOriginalSpeccontext Is Nothing Then Throw New BusinessException(GetTranslatedException(ExceptionLocalization.SpecificationContext))
        lOriginalSpecPlants = Material.GetMaterialPlants(lOriginalSpeccontext.RndvMaterial, True).ToList
        Dim lComparedSpeccontext = Session.Context.RndvSpContext.Where(Function(spcontext) spcontext.SP = aComparedSpecId AndAlso spcontext.SP_VERSION = aComparedSpecVersion AndAlso spcontext.CONTEXT = aComparedSpecHeader.Context).FirstOrDefault
        If lComparedSpeccontext Is Nothing Then Throw New BusinessException(GetTranslatedException(ExceptionLocalization.SpecificationContext))
        lComparedSpecPlants = Material.GetMaterialPlants(lComparedSpeccontext.RndvMaterial, True).ToList

        ' Only an empty list on both sides skips the comparison. If just one side has plants, the
        ' lists are compared and any difference is reported.
        If lComparedSpecPlants.Count = 0 And lOriginalSpecPlants.Count = 0 Then Return lReturn

        ' The comparer is set up for LocationHeaderDTO, so both lists are compared as collections
        ' of that type.
        Dim lCompObjects As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(Interfaces.Model.LocationHeaderDTO))
        Dim lResult As ComparisonResult = lCompObjects.Compare(lOriginalSpecPlants, lComparedSpecPlants)

        ' Only the first difference is kept. Its PropertyName is replaced with the section label,
        ' so a caller learns that the plants differ, not which nested member changed. For example,
        ' a change in the third plant's data comes back as one Difference labelled "Plants".
        If lResult.Differences.Any() Then
            lReturn = lResult.Differences.First
            lReturn.PropertyName = "Plants"
        End If

        Return lReturn
    End Function

    ''' <summary>
    ''' Attributes are read by the ID and Version carried on each header, not by separate id and
    ''' version arguments. An empty Difference is returned when neither side has attributes.
    ''' </summary>
    <LightAspects.DebugLogger(LogArguments:=True, LogResult:=True, LogTime:=True)>
    Private Function CompareSpecificationAttributes(ByVal aOriginalSpecHeader As SpecificationHeaderDTO, ByVal aComparedSpecHeader As SpecificationHeaderDTO) As Difference

        Dim lReturn As New Difference
        Dim lOriginalSpecAttributes = Attributes.GetHeaders(aOriginalSpecHeader.ID, aOriginalSpecHeader.Version).ToList
        Dim lComparedSpecAttributes = Attributes.GetHeaders(aComparedSpecHeader.ID, aComparedSpecHeader.Version).ToList

        If lComparedSpecAttributes.Count = 0 And lOriginalSpecAttributes.Count = 0 Then Return lReturn

        Dim lCompObjects As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(Interfaces.Model.AttributeDTO))
        ' Members marked with IgnoreCompareAttribute are left out, so changes to them never
        ' produce an "Attributes" difference.
        lCompObjects.Config.AttributesToIgnore.Add(GetType(IgnoreCompareAttribute))
        Dim lResult As ComparisonResult = lCompObjects.Compare(lOriginalSpecAttributes, lComparedSpecAttributes)

        If lResult.Differences.Any() Then
            lReturn = lResult.Differences.First
            lReturn.PropertyName = "Attributes"
        End If

        Return lReturn
    End Function

    ''' <summary>
    ''' Follows the same steps as the attribute comparison but with no ignored members. The first
    ''' difference found is labelled "AccessRights".
    ''' </summary>
    <LightAspects.DebugLogger(LogArguments:=True, LogResult:=True, LogTime:=True)>
    Private Function CompareSpecificationAccessRights(ByVal aOriginalSpecHeader As SpecificationHeaderDTO, ByVal aComparedSpecHeader As SpecificationHeaderDTO) As Difference

        Dim lReturn As New Difference
        Dim lOriginalSpecAccessRights = AccessRights.GetHeaders(aOriginalSpecHeader.ID, aOriginalSpecHeader.Version).ToList
        Dim lComparedSpecAccessRights = AccessRights.GetHeaders(aComparedSpecHeader.ID, aComparedSpecHeader.Version).ToList

        If lComparedSpecAccessRights.Count = 0 And lOriginalSpecAccessRights.Count = 0 Then Return lReturn

        Dim lCompObjects As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(Interfaces.Model.AccessRightDTO))
        Dim lResult As ComparisonResult = lCompObjects.Compare(lOriginalSpecAccessRights, lComparedSpecAccessRights)

        If lResult.Differences.Any() Then
            lReturn = lResult.Differences.First
            lReturn.PropertyName = "AccessRights"
        End If

        Return lReturn
    End Function

#Region "InfoCard"

    ''' <summary>
    ''' Compares the info fields under one info card node of each specification. Each side is given
    ''' its own node number, so cards at different positions can be compared. The result has one
    ''' entry per matched pair, whether or not the pair differs.
    ''' </summary>
    Public Function CompareSpecificationInfoFields(ByVal aSpecId1 As Decimal, ByVal aVersion1 As Decimal, ByVal aSpecId2 As Decimal, ByVal aVersion2 As Decimal, ByVal aOriginalInfoCardNodeNumber As Decimal, ByVal aComparedInfoCardNodeNumber As Decimal) As List(Of Interfaces.Model.SpecificationInfoFieldCompare) Implements ISpecification.CompareSpecificationInfoFields

        Dim lReturnCompare As New List(Of Interfaces.Model.SpecificationInfoFieldCompare)
        Dim lOriginalInfoFields = SpecificationInfoFields.GetLazy(aSpecId1, aVersion1, aOriginalInfoCardNodeNumber, True).ToList
        Dim lComparedInfoFields = SpecificationInfoFields.GetLazy(aSpecId2, aVersion2, aComparedInfoCardNodeNumber, True).ToList
        ' Each pair holds the original field as Key and the compared field as Value. The pairing
        ' rules belong to CreateMatchingInfoFields.
        Dim lMatchingInfoFields As List(Of KeyValuePair(Of Interfaces.Model.InfoFieldFullDTO, Interfaces.Model.InfoFieldFullDTO)) = SpecificationInfoFields.CreateMatchingInfoFields(lOriginalInfoFields, lComparedInfoFields)
        Dim lOriginalField As Interfaces.Model.InfoFieldDTO
        Dim lComparedField As Interfaces.Model.InfoFieldDTO
        Dim lFieldCompareItem As Interfaces.Model.SpecificationInfoFieldCompare

        For Each lInfoFieldPair In lMatchingInfoFields

            lOriginalField = lInfoFieldPair.Key
            lComparedField = lInfoFieldPair.Value

            ' The key objects record parent id, card node, field node and display type for each
            ' side, so a caller can find both fields again.
            lFieldCompareItem = New Interfaces.Model.SpecificationInfoFieldCompare With {
                .OriginalInfoField = New Interfaces.Model.SpecificationInfoFieldKeys(lOriginalField.ParentId, lOriginalField.InfoCardNodeNumber, lOriginalField.InfoFieldNodeNumber, lOriginalField.DisplayType),
                .ComparedInfoField = New Interfaces.Model.SpecificationInfoFieldKeys(lComparedField.ParentId, lComparedField.InfoCardNodeNumber, lComparedField.InfoFieldNodeNumber, lComparedField.DisplayType)
            }

            ' The compare item itself is passed in, so CompareInfoFieldPair can set values on it
            ' as well as return the list of differences.
            lFieldCompareItem.Differences = SpecificationInfoFields.CompareInfoFieldPair(lFieldCompareItem, lInfoFieldPair)

            ' Difference is only ever raised here, never cleared. A True value already set stays
            ' True. Otherwise it becomes True when the list has any entry, and a Nothing list
            ' leaves it unchanged.
            If Not lFieldCompareItem.Difference AndAlso lFieldCompareItem.Differences IsNot Nothing Then lFieldCompareItem.Difference = lFieldCompareItem.Differences.Any()
            lReturnCompare.Add(lFieldCompareItem)

        Next

        Return lReturnCompare
    End Function

    ''' <summary>
    ''' Loads every info card of both specifications, pairs them with CreateMatchingInfoCards, and
    ''' stores the result of CompareInfoCardPair on each pair as its Difference flag.
    ''' </summary>
    Public Function CompareSpecificationInfoCards(ByVal aOriginalSpecId As Decimal, ByVal aOriginalSpecVersion As Decimal, ByVal aComparedSpecId As Decimal, ByVal aComparedSpecVersion As Decimal) As List(Of Interfaces.Model.SpecificationInfoCardCompare) Implements ISpecification.CompareSpecificationInfoCards

        Dim lReturn As New List(Of Interfaces.Model.SpecificationInfoCardCompare)

        Dim lOriginalInfoCards = SpecificationInfoCards.GetLazy(aOriginalSpecId, aOriginalSpecVersion).ToList
        Dim lComparedInfoFields = SpecificationInfoCards.GetLazy(aComparedSpecId, aComparedSpecVersion).ToList
        Dim lMatchingInfoCardPairs As List(Of Interfaces.Model.SpecificationInfoCardCompare) = SpecificationInfoCards.CreateMatchingInfoCards(lOriginalInfoCards, lComparedInfoFields)

        For Each lInfoCardItem As Interfaces.Model.SpecificationInfoCardCompare In lMatchingInfoCardPairs
            lInfoCardItem.Difference = SpecificationInfoCards.CompareInfoCardPair(lInfoCardItem)
            lReturn.Add(lInfoCardItem)
        Next
        Return lReturn

    End Function

#End Region

#End Region

#End Region

#Region "Approvals"

    ''' <summary>
    ''' Returns what ExtractApprovalConfiguration builds for the given specification id and version.
    ''' </summary>
    <LightAspects.DebugLogger(LogArguments:=True, LogResult:=True, LogTime:=True)>
    Public Function GetConfigApprovals(aSpecId As Decimal, aSpecVersion As Decimal) As List(Of Interfaces.Model.ApprovalStatusInfo) Implements ISpecification.GetConfigApprovals

        Return ExtractApprovalConfiguration(aSpecId, aSpecVersion)

    End Function

#End Region
End Class
End Namespace
