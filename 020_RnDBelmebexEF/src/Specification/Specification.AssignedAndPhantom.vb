Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification
  Partial Public Class Specification
    Inherits BusinessObject
    Implements ISpecification

    ''' <summary>
    '''Fetches specifications this specification is assigned to
    ''' </summary>
    Public Function GetAssignedSpecifications(aSpecId As Decimal, aSpecVersion As Decimal) As IEnumerable(Of AssignedSpecificationDTO) Implements ISpecification.GetAssignedSpecifications

      Dim lSp As RndvSp = Session.Context.RndvSp.FindFast(Session.Context, aSpecId, aSpecVersion)

      Dim lSpecs As New List(Of AssignedSpecificationDTO)

      ' An unknown spec id or version returns an empty list, never Nothing, so callers can
      ' enumerate the result directly.
      If lSp Is Nothing Then Return lSpecs

      ' Links to fixed child versions
      Dim lParents As List(Of AssignedSpecificationDTO) = _
        Session.Context.RndvSpSp.Where(Function(x) x.SP = aSpecId _
                                                    AndAlso x.SP_VERSION = aSpecVersion _
                                                    AndAlso x.CHILD_SP_VERSION <> Decimal.MinusOne).Select(CustomMapper.RndvSpSp_DtoCompiled).ToList()

      ''we need to remove the phantom spec and it's historic versions and replace it with the latest version
      For Each lParent In Session.Context.RndvSpSp.Where(Function(x) x.SP = aSpecId _
                                                    AndAlso x.SP_VERSION = aSpecVersion _
                                                    AndAlso x.CHILD_SP_VERSION = Decimal.MinusOne).ToList

        ' Rows whose child version is -1 are phantom links and are resolved to one concrete
        ' version instead of being mapped as stored.
        Dim lResolvedSpec = ResolvePhantomSpec(lParent.SP, lParent.CHILD_SP)

        ' A phantom with no qualifying candidate is left out of the result.
        If lResolvedSpec IsNot Nothing Then
          lParents.Add(lResolvedSpec)
        End If

      Next

      ' Sorting comes last so resolved phantom rows sit among the direct rows by description.
      Return lParents.OrderBy(Function(x) x.Description)

    End Function


    ''' <summary>
    ''' function takes parameters of spec-parent and spec-child.  If the spec child is a phantom spec, then the correct version will be determined based on the spec parent
    ''' </summary>
    Public Function ResolvePhantomSpec(aParentId As Decimal, aChildSpecId As Decimal) As AssignedSpecificationDTO Implements ISpecification.ResolvePhantomSpec

      Dim lSpecCandidates As List(Of AssignedPhantomSpecificationDTO) = GetPhantomSpecificationCandidates(aParentId, aChildSpecId)
      Return GetPhantomSpecFromCandidates(lSpecCandidates)


    End Function


    ''' <summary>
    ''' Tiers are checked in order: active, then approved, then AllowModify.No, then historic. Each
    ''' later tier runs only when every earlier tier matched nothing.
    ''' </summary>
    Private Shared Function GetPhantomSpecFromCandidates(aSpecCandidates As List(Of AssignedPhantomSpecificationDTO)) As AssignedSpecificationDTO
      'try to return the lastest active, approved spec
      Dim lResult As AssignedPhantomSpecificationDTO = aSpecCandidates.Where(Function(x) x.Active = NullableBool.True).FirstOrDefault

      ' The active tier takes the first match in candidate order, not the highest version.
      If lResult IsNot Nothing Then
        Return lResult
      End If

      'now try to find approved
      Dim lFilteredCandidates As List(Of AssignedPhantomSpecificationDTO) = aSpecCandidates.Where(Function(x) x.Approved = NullableBool.True).ToList

      If lFilteredCandidates.Count > 0 Then
        Dim lMaxVersion As Decimal = lFilteredCandidates.Max(Function(x) x.Version)
        ' Within a tier the highest version wins; with approved versions 2 and 5, version 5 is
        ' returned.
        Return lFilteredCandidates.Where(Function(x) x.Version = lMaxVersion).FirstOrDefault
      End If

      'there are no active or approved, so let's try for latest non-historic version
      lFilteredCandidates = aSpecCandidates.Where(Function(x) x.AllowModify = AllowModify.No).ToList

      If lFilteredCandidates.Count > 0 Then
        Dim lMaxVersion As Decimal = lFilteredCandidates.Max(Function(x) x.Version)
        Return lFilteredCandidates.Where(Function(x) x.Version = lMaxVersion).FirstOrDefault
      End If

      'ok, we really cannot find a non-historic spec, we need to resolve to an allowed historic version that should be latest
      lFilteredCandidates = aSpecCandidates.Where(Function(x) x.Historic = NullableBool.True).ToList

      If lFilteredCandidates.Count > 0 Then
        Dim lMaxVersion As Decimal = lFilteredCandidates.Max(Function(x) x.Version)
        Return lFilteredCandidates.Where(Function(x) x.Version = lMaxVersion).FirstOrDefault
      End If

      'spec cannot be resolved.  user must give appropriate role who can override phantom and pick a spec
      Return Nothing

    End Function


  End Class




End Namespace
