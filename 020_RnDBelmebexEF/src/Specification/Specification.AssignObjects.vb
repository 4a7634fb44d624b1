' Assigns objects to a specification and, when anything was actually assigned, records a history
' entry and an event for it. The phantom entry point sets every object's version to -1 and then
' goes through the general entry point, which hands the assignment to AssignSpecToSpec and uses
' the returned assigned items for the history text. A private helper builds phantom-flagged
' candidate rows for a child specification by joining its versions with their status records.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Common
Imports RnD.Common.AOP.LOGS
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnDvSs = RnD.Model.EF.RndvSs
Imports RnDvSp = RnD.Model.EF.RndvSp
Imports RnD.BusinessLayer.EF.History
Namespace Specification
Partial Public Class Specification
    Inherits BusinessObject
    Implements ISpecification


#Region "Private Functions"
    <Log()>
    Private Function GetPhantomSpecificationCandidates(aParentId As Decimal, aChildSpecId As Decimal) As List(Of AssignedPhantomSpecificationDTO)

        ' Every version of the child specification joined to its status on SS is kept if the
        ' version is active or its status is approved, historic or has ALLOW_MODIFY of 2. Each
        ' surviving row becomes a DTO with IsPhantom set and ParentId taken from aParentId. An
        ' unknown child id gives an empty list.
        Dim lCandidates = (From lSp In Me.Session.Context.RndvSp
                           Where lSp.SP = aChildSpecId
                           Join lSs In Me.Session.Context.RndvSs On lSp.SS Equals lSs.SS
                           Where lSp.ACTIVE = NullableBool.True OrElse lSs.APPROVED = NullableBool.True OrElse lSs.ALLOW_MODIFY = 2 OrElse lSs.HISTORIC = NullableBool.True
                           Select New AssignedPhantomSpecificationDTO With {.AccessRight = lSp.AR,
                                                                            .ID = lSp.SP,
                                                                            .Description = lSp.DESCRIPTION,
                                                                            .SpecificationValue = lSp.SP_VALUE,
                                                                            .Version = lSp.SP_VERSION,
                                                                            .ParentId = aParentId,
                                                                            .Status = lSp.SS,
                                                                            .StatusDescription = lSs.DESCRIPTION,
                                                                            .StatusStyle1 = lSs.SS_STYLE1,
                                                                            .Active = lSs.ACTIVE,
                                                                            .Approved = lSs.APPROVED,
                                                                            .AllowModify = lSs.ALLOW_MODIFY,
                                                                            .Historic = lSs.HISTORIC,
                                                                            .IsPhantom = True}).ToList()

        Return lCandidates
    End Function
#End Region

#Region "Interface Functions"
    ''' <summary>
    '''     Assign Phantom Object(s) to Specification
    ''' </summary>
    ''' <param name="aId">Specification Id</param>
    ''' <param name="aVersion">Specification Version</param>
    ''' <param name="aObjects">Object(s) to assign to Specification</param>
    <Log()>
    Public Function AssignPhantomObjectToSpecification(aId As Decimal, aVersion As Decimal, aObjects As List(Of GenericDTOKeys)) As AssignObjectToSpecificationResponseDTO Implements ISpecification.AssignPhantomObjectToSpecification

        For Each lObject In aObjects
            ' This changes the caller's objects in place, so the same list keeps version -1 after
            ' the call returns.
            lObject.Version = -1
        Next

        Return AssignObjectToSpecification(aId, aVersion, aObjects)

    End Function

    ''' <summary>
    '''     Assign Object(s) to Specification
    ''' </summary>
    ''' <param name="aId">Specification Id</param>
    ''' <param name="aVersion">Specification Version</param>
    ''' <param name="aObjects">Object(s) to assign to Specification</param>
    <Log()>
    Public Function AssignObjectToSpecification(aId As Decimal, aVersion As Decimal, aObjects As List(Of GenericDTOKeys)) As AssignObjectToSpecificationResponseDTO Implements ISpecification.AssignObjectToSpecification
        Dim lAssignObjectToSpecificationResponseDTO As AssignObjectToSpecificationResponseDTO = Nothing

        ' FindFast may yield Nothing here. The assignment below still runs in that case, but no
        ' history or event is written.
        Dim lSpecification = Me.Session.Context.RndvSp.FindFast(Me.Session.Context, aId, aVersion)
        Dim lWhat As What = Nothing

        ' The response's AssignedItems must not be Nothing, because the check below calls Any on
        ' it.
        lAssignObjectToSpecificationResponseDTO = AssignSpecToSpec(aId, aVersion, aObjects)

        lWhat = What.catSpecificationSpecificationAssigned

        ' History and event are written only when at least one item was assigned and the
        ' specification was found. An assignment that assigns nothing leaves no trace.
        If lAssignObjectToSpecificationResponseDTO.AssignedItems.Any AndAlso lSpecification IsNot Nothing Then

            'Write what in history
            Dim lWhatDesc = Me.HistoryManagerObject.GetWhatDescription(lSpecification, lWhat.ToString)
            ' The joined items fill the format string from GetWhatDescription. For example,
            ' assigned items A and B are passed as the single argument "A, B".
            Me.HistoryObject.AddHistoryToEntity(lSpecification, lWhat.GetDescription, String.Format(lWhatDesc, String.Join(", ", lAssignObjectToSpecificationResponseDTO.AssignedItems)), lWhat.ToString)

            ' The event carries the specification id under the key SP. It does not carry the
            ' version.
            MyBase.InsertEvent(lSpecification, EventType.SpecificationAssignedToSpecification, New CustomKeyValuePair(Of String, Object)("SP", aId))
        End If

        ' The response is returned unchanged whether or not history was written.
        Return lAssignObjectToSpecificationResponseDTO

    End Function
#End Region

End Class

End Namespace
