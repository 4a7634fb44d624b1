' Saves and loads the status transitions of one life cycle version. SaveLifeCycleStatusTransitions
' pairs each new transition DTO with its old counterpart by from status, to status and transition
' number. It passes each pair to AddOrUpdateLifeCycleStatusTransition, then deletes the old
' transitions left unpaired. The add-or-update step inserts or updates the RndvLcTr entity,
' rewrites its ordered actions, and then saves its authorizations through
' SaveTransitionAuthorizations. FillStatusTransitionAuthorizations reads those authorizations back
' into a DTO with their users and user profiles.
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Logging
Imports RnD.BusinessLayer.Interfaces.LifeCycle
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Customizations.Interfaces.Security
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.SubstitutionSyntax.Common
Imports RnD.BusinessLayer.Interfaces.Grid
Imports System.Xml.Linq


Namespace LifeCycle
Partial Public Class LifeCycle
    Inherits BusinessObject
    Implements ILifeCycle


    ''' <summary>
    ''' Precondition: aParentId and aParentVersion must have values, because the method reads .Value
    ''' on them and an empty Nullable throws there.
    ''' </summary>
    Private Sub AddOrUpdateLifeCycleStatusTransition(ByVal aLifeCycleStatusTransition As StatusTransitionDTO, ByVal aOldLifeCycleStatusTransition As StatusTransitionDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
        ' A transition that fires only manually never stops further evaluation, so StopFurtherEval
        ' is forced to False before mapping.
        If aLifeCycleStatusTransition.TransitionOnlyManual = NullableBool.True Then
            aLifeCycleStatusTransition.StopFurtherEval = NullableBool.False
        End If

        Dim aNewEntity As RndvLcTr = CustomMapper.MapDto(aLifeCycleStatusTransition)

        Dim item As RndvLcTr = Session.Context.RndvLcTr.FindFast(Session.Context, aParentId, aParentVersion, aLifeCycleStatusTransition.StatusFrom, aLifeCycleStatusTransition.StatusTo, aLifeCycleStatusTransition.TransitionNumber)

        If item Is Nothing Then

            ' A new row gets the life cycle's description copied in; if the life cycle is not
            ' found, LC_DESC is an empty string.
            Dim lc = Session.Context.RndvLc.FindFast(Session.Context, aParentId, aParentVersion.Value)
            aNewEntity.StatusFromDef = Session.Context.RndvSs.FindFast(Session.Context, aNewEntity.SS_FROM)
            aNewEntity.StatusToDef = Session.Context.RndvSs.FindFast(Session.Context, aNewEntity.SS_TO)

            aNewEntity.WHAT = What.TransitionAdded.GetDescription()
            aNewEntity.VERSION = aParentVersion.Value
            aNewEntity.LC = aParentId.Value
            aNewEntity.LC_DESC = If(lc IsNot Nothing, lc.LC_DESC, String.Empty)

            Session.Context.RndvLcTr.AddFast(Session.Context, aNewEntity)
            ' Actions go in ascending Sequence order, so sequences 3, 1, 2 reach UpdateActions as
            ' the actions of 1, 2, 3.
            StatusTransition.UpdateActions(aNewEntity, aLifeCycleStatusTransition.Actions.OrderBy(Function(x) x.Sequence).Select(Function(x) x.Action))
        Else
            ' The DTO is mapped onto the tracked entity, and WHAT is marked as updated, only when
            ' the mapped copy differs from it; actions are rewritten in either case.
            If CompareObjectsUtils.GetObjectComparer().Compare(aNewEntity, item).Differences.Any Then
                CustomMapper.Map(aLifeCycleStatusTransition, item)
                item.WHAT = What.TransitionUpdated.GetDescription()
            End If
            StatusTransition.UpdateActions(item, aLifeCycleStatusTransition.Actions.OrderBy(Function(x) x.Sequence).Select(Function(x) x.Action))

        End If


        ' Authorizations are saved for added and updated transitions alike. A null list on either
        ' side becomes an empty one, so a transition with no old counterpart has every
        ' authorization compared against nothing.
        SaveTransitionAuthorizations(If(aLifeCycleStatusTransition.Authorizations IsNot Nothing, aLifeCycleStatusTransition.Authorizations.ToList(), New List(Of TransitionAuthorizationDTO)), If(aOldLifeCycleStatusTransition IsNot Nothing AndAlso aOldLifeCycleStatusTransition.Authorizations IsNot Nothing, aOldLifeCycleStatusTransition.Authorizations.ToList(), New List(Of TransitionAuthorizationDTO)), aParentId.Value, aParentVersion.Value)
    End Sub

    ''' <summary>The transitions of the life cycle version, as StatusTransitions reads them.</summary>
    Friend Function GetStatusTransitions(ByVal aLifeCycleId As Decimal, ByVal aLifeCycleVersion As Decimal) As IQueryable(Of StatusTransitionDTO)
        Return StatusTransitions.GetHeaders(aLifeCycleId, aLifeCycleVersion)
    End Function

    ''' <summary>
    ''' Fills the transition's authorizations (RndvLcFa), each with the users or user profiles it
    ''' names (RndvLcFaUs, RndvLcFaUp), as SaveTransitionAuthorizations writes them.
    ''' </summary>
    Private Sub FillStatusTransitionAuthorizations(ByVal aTransition As StatusTransitionDTO)
        ' The key values are copied into locals so the query compares against plain values rather
        ' than DTO properties.
        Dim lLc = aTransition.LifeCycleID, lVersion = aTransition.LifeCycleVersion, lFrom = aTransition.StatusFrom, lTo = aTransition.StatusTo, lNo = aTransition.TransitionNumber
        ' ToList loads the authorization rows before the loop, which then runs two more queries
        ' per row for its users and profiles.
        Dim lAuthorizations = Session.Context.RndvLcFa.Where(Function(x) x.LC = lLc AndAlso x.VERSION = lVersion AndAlso x.SS_FROM = lFrom AndAlso x.SS_TO = lTo AndAlso x.TR_NO = lNo).ToList()

        ' Any authorizations already on the DTO are replaced, not merged.
        aTransition.Authorizations = New List(Of TransitionAuthorizationDTO)
        For Each lFa In lAuthorizations
            ' Users come from an inner join with RndvUs, so an RndvLcFaUs row without a matching
            ' user is left out.
            Dim lFaId As Decimal? = lFa.LCFA_ID
            Dim lAuthorization As New TransitionAuthorizationDTO With {
                .StatusFrom = lFa.SS_FROM, .StatusTo = lFa.SS_TO, .TransitionNumber = lFa.TR_NO,
                .AuthorizationType = lFa.LCFA_TP, .AuthorizationId = lFa.LCFA_ID, .Condition = lFa.CF,
                .Users = (From lFaUs In Session.Context.RndvLcFaUs
                          Where lFaUs.LCFA_ID = lFaId
                          Join lUs In Session.Context.RndvUs On lFaUs.US Equals lUs.US
                          Select New UserIdentificationDTO With {
                              .ID = lUs.US, .Username = lUs.USERNAME,
                              .FirstName = lUs.RndvContact.FIRST_NAME, .MiddleName = lUs.RndvContact.MIDDLE_NAME, .LastName = lUs.RndvContact.LAST_NAME}).ToList(),
                .UserProfiles = (From lFaUp In Session.Context.RndvLcFaUp
                                 Where lFaUp.LCFA_ID = lFaId
                                 Select New UserProfileIdentificationDTO With {
                                     .ID = lFaUp.UP, .Version = lFaUp.UP_VERSION, .Description = lFaUp.RndvUp.DESCRIPTION}).ToList()
            }
            aTransition.Authorizations.Add(lAuthorization)
        Next
    End Sub

    ''' <summary>
    ''' Transitions are matched by from status, to status and transition number: each new one is
    ''' added or updated; an old one with no new counterpart is removed with its actions and
    ''' authorizations.
    ''' </summary>
    Private Sub SaveLifeCycleStatusTransitions(ByVal aNewTransitions As List(Of StatusTransitionDTO), ByVal aOldTransitions As List(Of StatusTransitionDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
        ' A copy is consumed so the caller's list is untouched; whatever remains after matching
        ' has no new counterpart and is deleted.
        Dim lRemaining As New List(Of StatusTransitionDTO)(aOldTransitions)
        For Each lNew In aNewTransitions
            ' If two new transitions share a key, only the first gets the old one; the second is
            ' passed Nothing.
            Dim lOld = lRemaining.FirstOrDefault(Function(o) o.StatusFrom = lNew.StatusFrom AndAlso o.StatusTo = lNew.StatusTo AndAlso o.TransitionNumber = lNew.TransitionNumber)
            If lOld IsNot Nothing Then lRemaining.Remove(lOld)
            AddOrUpdateLifeCycleStatusTransition(lNew, lOld, aParentId, aParentVersion)
        Next

        For Each lOld In lRemaining
            Dim lFrom = lOld.StatusFrom, lTo = lOld.StatusTo, lNo = lOld.TransitionNumber
            ' The user and user profile links of each authorization row are removed before the
            ' transition itself is deleted.
            For Each lFa In Session.Context.RndvLcFa.Where(Function(x) x.LC = aParentId AndAlso x.VERSION = aParentVersion AndAlso x.SS_FROM = lFrom AndAlso x.SS_TO = lTo AndAlso x.TR_NO = lNo).ToList()
                RemoveUserAndUserProfileAuthorizations(lFa)
            Next
            ' The old DTO is stamped with the parent id and version before it goes to
            ' StatusTransition.Delete.
            lOld.LifeCycleID = aParentId
            lOld.LifeCycleVersion = aParentVersion
            StatusTransition.Delete(lOld)
        Next
    End Sub

End Class
End Namespace
