' Pages active component headers, soft-deletes a specification version after a dependency check,
' and compares two specification versions property by property. DeleteSpecification loads the
' version by id and version, throws when ALLOW_MODIFY is already Yes, then asks
' CheckSpecificationDependencies for the first reference it can find. References are sought in
' child-specification links, bill-of-material items, requirement links and formula materials. Only
' when none is found is the version marked inactive and an event recorded.
' CompareSpecificationProperties compares the two headers from GetHeader, then appends one
' Difference each for plants, attributes and access rights when those comparisons report one.
Imports System.Data.Entity

Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Common
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Translation
Imports RnD.Common.CommentType

Namespace Specification
Partial Public Class Specification
    Inherits BusinessObject
    Implements ISpecification


    Public Function [GetComponentHeaders](aFilter As String, aTake As Integer, aSkip As Integer) As ComponentsHeaderDTO Implements ISpecification.GetComponentHeaders

        ' A null or empty filter becomes "", and Contains("") matches every row, so an empty
        ' filter returns all active components.
        Dim lFilter As String = If(String.IsNullOrEmpty(aFilter), "", aFilter).ToLower

        Dim query = Session.Context.RndvComp.OrderBy(Function(x) x.CP).Select(CustomMapper.RndvComp_HeaderDto)

        ' Skip and Take page the filtered rows; for example aSkip 20 and aTake 10 return matches
        ' 21 to 30 in CP order.
        Dim lResult = query.Where(Function(x) x.Active = NullableBool.Yes AndAlso (x.ShortDescription.ToLower.Contains(lFilter) OrElse x.Description.ToLower.Contains(lFilter))).Skip(aSkip).Take(aTake).ToList()

        ' Count is the number of distinct CP values over all RndvComp rows, ignoring Active and
        ' the filter, so it can differ from the number of matching rows.
        Return New ComponentsHeaderDTO With {.Count = Session.Context.RndvComp.GroupBy(Function(x) x.CP).Count(), .Components = lResult}

    End Function

    Friend Function DeleteSpecification(aSpId As Decimal, aSpVersion As Decimal) As DeleteSpecificationResult
        ' The key array is id then version.
        Dim lSpec = Session.Context.RndvSp.FindFast(Session.Context, {aSpId, aSpVersion})

        ' Deletion sets ALLOW_MODIFY to Yes below, so a second delete of the same version throws
        ' here.
        If lSpec.ALLOW_MODIFY = AllowModify.Yes Then
            Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("SpecNotEditable"))
        End If

        Dim lDeleteSpecificationResult = Me.CheckSpecificationDependencies(lSpec)
        ' Changes are made only on the loaded entity; this method does not save the context.
        If lDeleteSpecificationResult.Succeeded Then
            lSpec.SS = 1000007D
            lSpec.ACTIVE = NullableBool.No
            lSpec.ALLOW_MODIFY = AllowModify.Yes
            InsertEvent(lSpec, EventType.DeleteSpecification)
        End If
        Return lDeleteSpecificationResult
    End Function

    Friend Function CheckSpecificationDependencies(aRndvSp As RndvSp) As DeleteSpecificationResult _
        Implements ISpecification.CheckSpecificationDependencies

        ' The result carries the id, version and value of the checked specification; the checks
        ' run in a fixed order and the first hit returns, so at most one reference is reported.
        Dim lCheckSpecificationDependenciesResult As New DeleteSpecificationResult()
        Dim lId = aRndvSp.SP
        Dim lVersion = aRndvSp.SP_VERSION
        lCheckSpecificationDependenciesResult.ID = lId
        lCheckSpecificationDependenciesResult.Version = lVersion
        lCheckSpecificationDependenciesResult.ShortDescription = aRndvSp.SP_VALUE
        Dim lSameSp = Session.Context.RndvSpSp.FirstOrDefault(Function(x) x.CHILD_SP = lId AndAlso x.CHILD_SP_VERSION = lVersion)
        If lSameSp IsNot Nothing Then
            lCheckSpecificationDependenciesResult.Succeeded = False
            lCheckSpecificationDependenciesResult.ReferencedInShortDescription = lSameSp.Specification.SP_VALUE
            lCheckSpecificationDependenciesResult.ReferencedInType = "RndvSp"
            Return lCheckSpecificationDependenciesResult
        End If
        Dim lSpecifications = Session.Context.RndvSp.Where(Function(x) x.SP = lId).ToList()
        ' Bill-of-material items match on the specification id alone, whatever the version.
        Dim lRefSpMapped = Session.Context.RndvBomItem.FirstOrDefault(Function(x) x.COMPONENT_SP = lId)

        ' A BOM reference blocks only when the id has exactly one version; for example, with
        ' versions 1 and 2 present, deleting version 2 passes this check even if a BOM item uses
        ' the id.
        If lRefSpMapped IsNot Nothing AndAlso lSpecifications.Count = 1 Then
            lCheckSpecificationDependenciesResult.Succeeded = False
            lCheckSpecificationDependenciesResult.ReferencedInShortDescription = lRefSpMapped.SP_VALUE
            lCheckSpecificationDependenciesResult.ReferencedInType = "RndvBomItem"
            Return lCheckSpecificationDependenciesResult
        End If
        Dim lRelatedRq = Session.Context.RndvRqSp.FirstOrDefault(Function(x) x.SP = lId AndAlso x.SP_VERSION = lVersion)
        If lRelatedRq IsNot Nothing Then
            lCheckSpecificationDependenciesResult.Succeeded = False
            lCheckSpecificationDependenciesResult.ReferencedInShortDescription = lRelatedRq.RndvRq.RQ_VALUE
            lCheckSpecificationDependenciesResult.ReferencedInType = "RndvRq"
            Return lCheckSpecificationDependenciesResult
        End If
        Dim lRelatedFm = Session.Context.RndvFmMat.FirstOrDefault(Function(x) x.SP = lId AndAlso x.SP_VERSION = lVersion)
        If lRelatedFm IsNot Nothing Then
            lCheckSpecificationDependenciesResult.Succeeded = False
            lCheckSpecificationDependenciesResult.ReferencedInShortDescription = lRelatedFm.RndvRq.RQ_VALUE
            lCheckSpecificationDependenciesResult.ReferencedInType = "RndvFmMat"
            Return lCheckSpecificationDependenciesResult
        End If
        Return lCheckSpecificationDependenciesResult
    End Function

    Public Function CompareSpecificationProperties(aOriginalSpecId As Decimal, aOriginalSpecVersion As Decimal, aComparedSpecId As Decimal, aComparedSpecVersion As Decimal) As System.Collections.Generic.List(Of KellermanSoftware.CompareNetObjects.Difference) Implements ISpecification.CompareSpecificationProperties
        Dim lResult As New List(Of Difference)
        Dim lOriginalSpecHeader = Me.GetHeader(aOriginalSpecId, aOriginalSpecVersion)
        Dim lComparedSpecHeader = Me.GetHeader(aComparedSpecId, aComparedSpecVersion)
        Dim compare = CompareObjectsUtils.GetObjectComparer(GetType(SpecificationHeaderDTO))
        Dim result = compare.Compare(lOriginalSpecHeader, lComparedSpecHeader)

        ' With no header differences lResult stays a new empty list; otherwise it becomes the
        ' comparer's own Differences list, and the later additions go into that list.
        If result.Differences.Any() Then
            lResult = result.Differences
        End If

        ' The plant comparison gets both ids, versions and headers; the attribute and access-right
        ' comparisons below get only the headers.
        Dim lSpecPlantsDiff = Me.CompareSpecificationPlants(aOriginalSpecId, aOriginalSpecVersion, lOriginalSpecHeader, aComparedSpecId, aComparedSpecVersion, lComparedSpecHeader)

        ' A Difference whose PropertyName is Nothing means that comparison found no change and is
        ' not added.
        If lSpecPlantsDiff.PropertyName IsNot Nothing Then
            lResult.Add(lSpecPlantsDiff)
        End If

        Dim lSpecAttributesDiff = Me.CompareSpecificationAttributes(lOriginalSpecHeader, lComparedSpecHeader)

        If lSpecAttributesDiff.PropertyName IsNot Nothing Then
            lResult.Add(lSpecAttributesDiff)
        End If

        Dim lSpecAccessRightsDiff = Me.CompareSpecificationAccessRights(lOriginalSpecHeader, lComparedSpecHeader)

        If lSpecAccessRightsDiff.PropertyName IsNot Nothing Then
            lResult.Add(lSpecAccessRightsDiff)
        End If

        Return lResult
    End Function

End Class

End Namespace
