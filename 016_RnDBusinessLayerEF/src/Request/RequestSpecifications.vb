' Keeps the links between a request and its specifications, stored as RndvRqSp rows keyed by
' request, specification and specification version; a version of -1 marks a phantom link that the
' ISpecification service turns into a DTO when read. GetAssignedSpecifications reads both kinds of
' row, UpdateSpecifications compares old and new DTO lists and adds or removes rows through Save,
' and AssignSpecification checks each requested object before adding it to the request's own
' collection. All changes are staged on Session.Context. The ISpecification service is built
' lazily and cached for the life of the instance.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports System.Data.Entity

Namespace Request

Public Class RequestSpecifications
    Inherits BusinessObject
    Implements IRequestSpecifications


#Region " Fields "
    ''' <summary>
    ''' Filled on first use by the Specification property and reused afterwards.
    ''' </summary>
    Private mSpecification As ISpecification
#End Region

#Region " Constructors "
    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub
#End Region

#Region " IRequestSpecifications "

    ''' <summary>
    ''' Gets all specifications assigned to specified request
    ''' </summary>
    ''' <param name="aRequestId">request identifier</param>
    Public Function GetAssignedSpecifications(aRequestId As Decimal) As IEnumerable(Of AssignedSpecificationDTO) Implements IRequestSpecifications.GetAssignedSpecifications

        ' An unknown request gives an empty list, whereas AssignSpecification throws in the same
        ' case.
        Dim request = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)
        Dim lResult = New List(Of AssignedSpecificationDTO)

        If request Is Nothing Then
            Return lResult
        End If

        ' Rows with a concrete version go straight through the compiled mapper; phantom rows
        ' (version -1) are loaded as entities so they can be resolved one by one below.
        Dim relations = Session.Context.RndvRqSp.Where(Function(x) x.RQ = aRequestId AndAlso x.SP_VERSION <> -1D).Select(CustomMapper.RndvRqSp_DtoCompiled).ToList
        Dim phantoms = Session.Context.RndvRqSp.Where(Function(x) x.RQ = aRequestId AndAlso x.SP_VERSION = -1D).ToList

        For Each phantomRelation As RndvRqSp In phantoms
            ' A phantom that resolves to Nothing is left out of the result without any error.
            Dim resolvedPhantom = Specification.ResolvePhantomSpec(aRequestId, phantomRelation.SP)
            If resolvedPhantom IsNot Nothing Then
                relations.Add(resolvedPhantom)
            End If
        Next

        ' Concrete and resolved phantom links are merged before sorting, so both kinds appear in
        ' one Description order.
        Return relations.OrderBy(Function(x) x.Description)
    End Function

    ''' <summary>
    ''' Updates specifications associated with request
    ''' </summary>
    ''' <param name="aNewRequest">request</param>
    ''' <param name="aOldRequest">old specifications value</param>
    Public Sub UpdateSpecifications(aNewRequest As RequestFullDTO, aOldRequest As RequestFullDTO) Implements IRequestSpecifications.UpdateSpecifications
        ' When the comparer finds no differences, no rows are read or written.
        Dim lComparisonResult = CompareObjectsUtils.GetObjectComparer.Compare(aNewRequest.Specifications, aOldRequest.Specifications)
        If lComparisonResult.Differences.Any() Then
            ' ToList gives Save its own copies, so removing matched entries from the old list does
            ' not touch the DTO's collection.
            Save(aNewRequest.Specifications.ToList(), aOldRequest.Specifications.ToList(), aNewRequest)
        End If
    End Sub
#End Region

#Region " Private methods "
    Private Sub Save(aNewSpecs As List(Of AssignedSpecificationDTO), aOldSpecs As List(Of AssignedSpecificationDTO), aNewRequest As RequestFullDTO)
        For Each newSpec In aNewSpecs
            ' A match on both ID and Version removes the entry from the old list, so only dropped
            ' links are left in it after the loop. For example, with old {A v1, B v2} and new {A
            ' v1, C v3}, A is removed from the old list, A and C are passed to AddAssociation, and
            ' B is left to be deleted.
            Dim spec = aOldSpecs.FirstOrDefault(Function(x) x.ID.Equals(newSpec.ID) AndAlso x.Version.Equals(newSpec.Version))
            If spec IsNot Nothing Then
                aOldSpecs.Remove(spec)
            End If

            ' Runs for unchanged specs too; AddAssociation does nothing when the row already
            ' exists.
            AddAssociation(newSpec, aNewRequest)
        Next

        '' removing assignment to specifications which were removed
        RemoveAssociations(aOldSpecs, aNewRequest)
    End Sub

    Private Sub AddAssociation(aSpec As AssignedSpecificationDTO, aRequest As RequestFullDTO)
        ' The lookup makes the add idempotent. aRequest.ID.Value throws if the request has no ID.
        Dim assignment = Session.Context.RndvRqSp.FirstOrDefault(Function(x) x.RQ = aRequest.ID.Value AndAlso x.SP = aSpec.ID AndAlso x.SP_VERSION = aSpec.Version)
        If assignment Is Nothing Then
            Dim newAssignment = New RndvRqSp With {.RQ = aRequest.ID.Value,
                                                   .SP = aSpec.ID,
                                                   .SP_VERSION = aSpec.Version}
            Session.Context.RndvRqSp.AddFast(Session.Context, newAssignment)
        End If
    End Sub

    Private Sub RemoveAssociations(aOldSpecs As IEnumerable(Of AssignedSpecificationDTO), aRequest As RequestFullDTO)
        For Each oldSpec In aOldSpecs
            ' Links that are already absent are skipped quietly.
            Dim assignment = Session.Context.RndvRqSp.FirstOrDefault(Function(x) x.RQ = aRequest.ID.Value AndAlso x.SP = oldSpec.ID AndAlso x.SP_VERSION = oldSpec.Version)
            If assignment IsNot Nothing Then
                Session.Context.RndvRqSp.RemoveFast(Session.Context, assignment)
            End If
        Next
    End Sub

#End Region

    Private ReadOnly Property Specification As ISpecification
        Get
            If mSpecification Is Nothing Then
                mSpecification = (New BelmebexIoCContainer(Session)).Instance.Specification
            End If
            Return mSpecification
        End Get
    End Property

#Region " Public methods "
    <SpecificationManagementLicense>
    Public Function AssignSpecification(aId As Decimal, aObjects As List(Of GenericDTOKeys)) As AssignObjectToRequestResponseDTO Implements IRequestSpecifications.AssignSpecification

        Dim response As New AssignObjectToRequestResponseDTO
        ' Unlike the read path, a missing parent request is a BusinessException with a translated
        ' message.
        Dim lRequest = Session.Context.RndvRq.FindFast(Session.Context, aId)
        If lRequest Is Nothing Then
            Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("ParentRequestWithIdNotFound"), aId))
        End If

        ' Failures are collected per object in response.Errors, and the loop carries on with the
        ' next object.
        For Each lObject In aObjects

            Dim lSP = Session.Context.RndvSp.Where(Function(x) x.SP = lObject.ID).FirstOrDefault

            ' The checks run in this order: exact duplicate, then an existing phantom for the same
            ' spec, then a phantom requested while any version exists. For example, if SP 5 is
            ' linked as -1 and 5 v2 is requested, the second check stops it.
            If IsAssignedTwice(lRequest, lObject) Then
                response.Errors.Add(String.Format(GetTranslatedException("ObjectCanNotBeAssignedTwice"), lSP.SP_VALUE))
                Continue For
            End If

            If IsVersionAssignedAlready(lRequest, lObject) Then
                response.Errors.Add(String.Format(GetTranslatedException("ObjectCanNotBeAssignedAsPhantom"), lSP.SP_VALUE))
                Continue For
            End If

            If IsPhantomAssignedAlready(lRequest, lObject) Then
                response.Errors.Add(String.Format(GetTranslatedException("ObjectCanNotBeAssignedWithSpecificVersion"), lSP.SP_VALUE))
                Continue For
            End If

            ' The row goes into the tracked request's collection, so later objects in this same
            ' loop see it in the checks above; duplicates within aObjects are reported, not added.
            lRequest.RndvRqSp.Add(New RndvRqSp() With
                                  {.RQ = aId,
                                   .SP = lObject.ID,
                                   .SP_VERSION = lObject.Version})

            response.AssignedItems.Add(lSP.SP_VALUE)
        Next
        Return response
    End Function
#End Region


    Private Shared Function IsVersionAssignedAlready(aRequest As RequestRecord, aSpec As GenericDTOKeys) As Boolean
        ' True when this spec is already linked as a phantom, whatever version is now requested.
        Return aRequest.RndvRqSp.Any(Function(x) x.SP = aSpec.ID AndAlso x.SP_VERSION = -1D)
    End Function

    Private Shared Function IsPhantomAssignedAlready(aRequest As RequestRecord, aSpec As GenericDTOKeys) As Boolean
        ' Only applies when a phantom is requested, and then any existing link to the spec blocks
        ' it.
        Return aSpec.Version = -1D AndAlso aRequest.RndvRqSp.Any(Function(x) x.SP = aSpec.ID)
    End Function

    Private Shared Function IsAssignedTwice(aRequest As RequestRecord, aSpec As GenericDTOKeys) As Boolean
        ' Exact match on spec and version.
        Return aRequest.RndvRqSp.Any(Function(x) x.SP = aSpec.ID AndAlso x.SP_VERSION = aSpec.Version)
    End Function

End Class

End Namespace
