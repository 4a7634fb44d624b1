' Builds and caches the list of approver users for a specification's state change, and offers
' predicates that narrow RndvSpApproval rows to the current entity's SP, SP_VERSION and SS.
' GetApprovers first takes users named directly on RndvSpSsApproval rows for the target state. It
' then adds users linked through active RndvUp rows named in APPROVER_UP. When adhoc approval is
' on, HandleCustomApprovers may rework the list.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Approver
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Common

Namespace Approver
Partial Public Class SpecificationApprover
    Inherits EntityApprover(Of RndvSp, RndvSpApproval)

    ''' <summary>
    ''' compose list of approvers, including adhocs
    ''' </summary>
    ''' <remarks>
    ''' if <see cref="RndvSp.HAS_ADHOC_APPROVAL"/> is true, get adhoc approvers
    ''' </remarks>
    Private Function GetApprovers(ASsFrom As Decimal, ASsTo As Decimal) As List(Of IUserCustomApproval)
        ' The result is cached in mApproverUsers, so later calls return it unchanged whatever
        ' ASsFrom and ASsTo they pass.
        If mApproverUsers Is Nothing Then
            mApproverUsers = New List(Of IUserCustomApproval)

            'get custom approvers of current ss, means ass.Ss = param Ss                        
            Dim lCustomApproverUss = (From x In Session.Context.RndvSpSsApproval Where x.SP = mEntity.SP AndAlso x.SP_VERSION = mEntity.SP_VERSION AndAlso x.SS = ASsTo AndAlso x.APPROVER_US IsNot Nothing _
                                    Select x.APPROVER_US.Value).ToList

            ' Directly named users are marked True.
            mApproverUsers.AddRange((From x In lCustomApproverUss Select New UserCustomApproval(x, True)).ToList)

            'get custom approvers of current ups
            'means ups of current ss
            'rndvspssapproval -> rndvup -> rndvupus
            Dim lCustomApprovers = (From x In Session.Context.RndvSpSsApproval Where x.SP = mEntity.SP AndAlso x.SP_VERSION = mEntity.SP_VERSION _
                                                            AndAlso x.SS = ASsTo _
                                    Join y In Session.Context.RndvUp On x.APPROVER_UP Equals CType(y.UP, Decimal?) Where y.ACTIVE = NullableBool.True Join z In Session.Context.RndvUpUs On z.UP Equals y.UP Where Not lCustomApproverUss.Contains(z.US) _
                                    Select z.US Distinct).ToList

            ' Users reached through APPROVER_UP are marked False. The Contains filter keeps a user
            ' already named directly from appearing again, so a user named directly and also in an
            ' RndvUp row appears once, marked True. Distinct collapses users found through several
            ' RndvUp rows.
            mApproverUsers.AddRange((From x In lCustomApprovers Select New UserCustomApproval(x, False)).ToList)

            'take adhoc approver defined on sp only, if exists
            If mEntity.HAS_ADHOC_APPROVAL = NullableBool.True Then
                ' The cache is replaced by the adjusted list, so the adjustment is kept for later
                ' calls.
                mApproverUsers = HandleCustomApprovers(mApproverUsers, ASsFrom, ASsTo)
            End If
        End If

        
        Return mApproverUsers
    End Function

    Private mTimeZone As Timezone.TimeZone
    Private ReadOnly Property TimeZone As Timezone.TimeZone
        Get
            ' Created on first access and reused for this instance.
            If mTimeZone Is Nothing Then mTimeZone = New Timezone.TimeZone(Session)

            Return mTimeZone
        End Get
    End Property

    Private Function IsApprovedForEntity(spap As RndvSpApproval) As Boolean
        ' Matches the entity's key and current SS, with PASSED False; mEntity.SS.Value throws if
        ' SS has no value.
        Return spap.SP = mEntity.SP AndAlso spap.SP_VERSION = mEntity.SP_VERSION AndAlso spap.SS = mEntity.SS.Value AndAlso spap.PASSED = NullableBool.False
    End Function

    Private Function MustApproveForEntity(x As RndvSpApproval) As Boolean
        ' Same key match, with MUST_APPROVE set.
        Return x.SP = mEntity.SP AndAlso x.SP_VERSION = mEntity.SP_VERSION AndAlso x.SS = mEntity.SS.Value AndAlso x.MUST_APPROVE
    End Function

    Private Function HasPassedForEntity(x As RndvSpApproval) As Boolean
        Return x.SP = mEntity.SP AndAlso x.SP_VERSION = mEntity.SP_VERSION AndAlso x.SS = mEntity.SS.Value AndAlso x.PASSED = NullableBool.False
    End Function

    Private Function MatchesEntity(x As RndvSpApproval) As Boolean
        ' Key and current-state match only, ignoring PASSED and MUST_APPROVE.
        Return x.SP = mEntity.SP AndAlso x.SP_VERSION = mEntity.SP_VERSION AndAlso x.SS = mEntity.SS.Value
    End Function
End Class
End Namespace
