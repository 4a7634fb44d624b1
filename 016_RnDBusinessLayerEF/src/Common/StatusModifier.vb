' Moves lifecycle-driven entities to a new status, funnelling every public entry point into the
' shared ModifyStatus routine with different flag combinations, credentials and comments. The
' approve/reject entry point first consults an IEntityApprover from EntityApproverFactory. It
' records each user's approval and only changes status once everybody has approved. A rejection
' clears the approval and changes status at once. Customization, timezone and lifecycle helpers
' are created lazily from the same session and cached per instance. The CanUserDoTransition
' overloads check access rights, then test each candidate transition against the user with
' ValidateTransitionFA.
Imports D = RnD.Common.Enums.What
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.EF.CustomizationHelpers
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.LifeCycle
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Base
Imports RnD.BusinessLayer.Interfaces.Common.PartDeactivation
Imports RnD.BusinessLayer.Interfaces.Customization
Imports RnD.BusinessLayer.Interfaces.Model.Template
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.ExtensionMethods
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Data.Enums.ExtensionMethods
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Approver
Imports RnD.BusinessLayer.Interfaces.Substitution.Model

Namespace Common
Partial Public Class StatusModifier
    Inherits BusinessObject
    Implements IStatusModifier

    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(StatusModifier))

    ''' <summary>
    ''' The session given here is the one every lazily created helper and every context query in
    ''' this class uses.
    ''' </summary>
    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub


    ''' <summary>
    ''' Built on first read and then reused, so every call on this instance shares one helper bound
    ''' to Session.
    ''' </summary>
    Private ReadOnly Property CustomizationHelper As CustomizationHelper
        Get
            If mCustomizationHelper Is Nothing Then
                mCustomizationHelper = New CustomizationHelper(Session)
            End If
            Return Me.mCustomizationHelper
        End Get
    End Property

    ''' <summary>
    ''' Same lazy pattern as CustomizationHelper: mTimeZone stays Nothing until the first read.
    ''' </summary>
    Private ReadOnly Property TimeZone As Timezone.TimeZone
        Get
            If mTimeZone Is Nothing Then
                mTimeZone = New Timezone.TimeZone(Session)
            End If
            Return mTimeZone
        End Get
    End Property

    ''' <summary>
    ''' Protected backing field for CustomizationHelper, so code elsewhere in the class hierarchy
    ''' can see whether the helper has been created yet.
    ''' </summary>
    Protected mCustomizationHelper As CustomizationHelper = Nothing

    Protected mTimeZone As Timezone.TimeZone

    Private mLifecycle As LifeCycle.LifeCycle

    Public Shared UserSpecifier As Decimal = 1
    Public Shared UserProfileSpecifier As Decimal = 2

    ''' <summary>
    ''' Created on first access with the current Session and cached in mLifecycle.
    ''' </summary>
    Protected ReadOnly Property Lifecycle As LifeCycle.LifeCycle
        Get
            If mLifecycle Is Nothing Then
                mLifecycle = New LifeCycle.LifeCycle(Session)
            End If
            Return mLifecycle
        End Get
    End Property

    ''' <summary>
    ''' Every entity goes through ModifyStatus with True as the fifth argument, the position the
    ''' all-transitions methods fill with False. NextStatus.Value throws if NextStatus is empty.
    ''' </summary>
    Public Sub ModifyStatusWithOnlyManualTransitions(aData As StatusChangeHelperDTO) Implements IStatusModifier.ModifyStatusWithOnlyManualTransitions
        ' The query is deferred, so ResolveEntityFromDto runs for each DTO only as the loop
        ' reaches it.
        Dim lStatusChangingEntityList As IEnumerable(Of IStatusChangingEntity) = (From lObject In aData.Objects Select Me.ResolveEntityFromDto(lObject))

        For Each lStatusChangingEntity As IStatusChangingEntity In lStatusChangingEntityList
            ' For RndvSp entities only, a pending approval is cleared with ClearApproval(False)
            ' before the status change, so the manual change is not left waiting on approvers.
            If TypeOf lStatusChangingEntity Is RndvSp Then
                Dim lApprover As IEntityApprover = EntityApproverFactory.GetEntityApprover(lStatusChangingEntity)
                If lApprover.IsPendingApproval Then
                    lApprover.ClearApproval(False)
                End If
                lApprover.Dispose()
            End If
            Me.ModifyStatus(aData.NextStatus.Value, lStatusChangingEntity, False, False, True, aData.Credentials, aData.Comment, Nothing)
            ' A workflow template also drags its lifecycle, looked up by WF_LC and WF_LC_VERSION,
            ' to the same status. If no lifecycle is found, only the template changes.
            If TypeOf lStatusChangingEntity Is RndvWfTp Then
                Dim WFTP As RndvWfTp = CType(lStatusChangingEntity, RndvWfTp)
                Dim lLC As RndvLc = Me.Session.Context.RndvLc.FindFast(Me.Session.Context, WFTP.WF_LC, WFTP.WF_LC_VERSION)
                If lLC IsNot Nothing Then
                    Me.ModifyStatus(aData.NextStatus.Value, lLC, False, False, True, aData.Credentials, aData.Comment, Nothing)
                End If
            End If
        Next
    End Sub

    Public Sub ModifyStatusWithApproveRejectTransitions(aData As StatusChangeHelperDTO) Implements IStatusModifier.ModifyStatusWithApproveRejectTransitions
        ' get status changing entities list
        Dim lStatusChangingEntityList As IEnumerable(Of IStatusChangingEntity) = (From lObject In aData.Objects Select Me.ResolveEntityFromDto(lObject))

        For Each lStatusChangingEntity As IStatusChangingEntity In lStatusChangingEntityList
            Dim lApprover As IEntityApprover = EntityApproverFactory.GetEntityApprover(lStatusChangingEntity)
            ' Entities with no approver are skipped entirely, so their status does not change in
            ' this path.
            If lApprover Is Nothing Then
                Continue For
            End If

            If Not VerifyIsRejectState(aData.NextStatus) Then
                ' IF NOT APPROVE NEXT THEN OR APPROVE THEN PROCEED DEFAULT FLOW  OTHERWISE IF REJECT NEXT OR REJECT THEN PROCEED WITH REJECT FLOW
                If lApprover.IsPendingApproval Then
                    ' The approving user is resolved from the session's database user, and the
                    ' login name from the supplied credentials is passed along with it.
                    Dim LActiveUser As RndvUs = GetActiveUser(Session.User.DatabaseUser)
                    Dim lSuccess As Boolean = lApprover.SetPassedProperty(LActiveUser, True, aData.Credentials.Username)

                    If lSuccess Then
                        ' The cast assumes the entity also implements IAuditable. WHAT is set only
                        ' when this user's approval was actually recorded.
                        CType(lStatusChangingEntity, IAuditable).WHAT = D.APPROVE.GetDescription
                    End If

                    ' The status moves only after the last approver passes. At that point the
                    ' approval is cleared and D.APPROVE is handed to ModifyStatus.
                    If lApprover.HasEverybodyApproved Then
                        lApprover.ClearApproval(False)

                        ModifyStatus(aData.NextStatus.Value, lStatusChangingEntity, False, False, False, aData.Credentials, aData.Comment, D.APPROVE)
                    Else
                        ' On a partial approval the status stays put, but the signature is still
                        ' checked against the transitions matching this move.
                        If lSuccess Then
                            ' Built as an expression so EF can translate it into a query. Example:
                            ' an entity in status 10 on lifecycle 5 version 1 heading to status 20
                            ' selects only the 10→20 transitions of lifecycle 5 version 1. Each
                            ' .Value throws if LC, LC_VERSION or SS is empty.
                            Dim lExpression As Expression(Of Func(Of RndvLcTr, Boolean)) = Function(x) x.LC = lStatusChangingEntity.LC.Value AndAlso
                                                                                                          x.VERSION = lStatusChangingEntity.LC_VERSION.Value AndAlso
                                                                                                          x.SS_TO = aData.NextStatus.Value AndAlso
                                                                                                          x.SS_FROM = lStatusChangingEntity.SS.Value

                            Dim lTrans As List(Of StatusModifier.Transition) = Session.Context.RndvLcTr.Where(lExpression).Select(Function(x) New Transition With {.RndvLcTr = x}).ToList()

                            VerifyElectronicSignatureWithoutAudit(lTrans, aData.Credentials, lStatusChangingEntity, aData.Comment)

                            Dim lEntityEntry As DbEntityEntry(Of IStatusChangingEntity) = Session.Context.Entry(lStatusChangingEntity)
                            ' If the context still sees the entity as Unchanged, flagging LC as
                            ' modified makes EF treat the entity as Modified, so a later
                            ' SaveChanges writes the entity.
                            If lEntityEntry.State = EntityState.Unchanged Then
                                lEntityEntry.Property(Of Decimal?)("LC").IsModified = True
                            End If
                        End If
                    End If
                Else
                    ' Nothing is awaiting approval, so the normal status change runs without an
                    ' approval marker.
                    ModifyStatus(aData.NextStatus.Value, lStatusChangingEntity, False, False, False, aData.Credentials, aData.Comment, Nothing)
                End If
            Else
                ' rejection
                lApprover.ClearApproval(True)

                ModifyStatus(aData.NextStatus.Value, lStatusChangingEntity, False, False, False, aData.Credentials, aData.Comment, Nothing)
                ' WHAT is set after the status change, so APPROVAL_TERMINATED is the value left on
                ' the entity.
                CType(lStatusChangingEntity, IAuditable).WHAT = D.APPROVAL_TERMINATED.GetDescription
            End If

            ' Disposed once per entity, after whichever branch ran. Entities skipped at the null
            ' check have nothing to dispose.
            lApprover.Dispose()
        Next
    End Sub


    ''' <summary>
    ''' This single-entity overload passes True as the fourth argument, the position the DTO
    ''' overload fills with aSkipElectronicSignature. It supplies no credentials or comment.
    ''' </summary>
    Public Sub ModifyStatusWithOnlyManualTransitions(aData As IStatusChangingEntity, aNextStatus As Decimal?)
        ModifyStatus(aNextStatus.Value, aData, False, True, True, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Each entity gets its own ModifyStatus call with True in the third position, the slot the DTO
    ''' overload fills with aSaveChangesIncluded.
    ''' </summary>
    Public Sub ModifyStatusWithAllTransitions(aTargetedStatus As Decimal?, aEntities As IEnumerable(Of IStatusChangingEntity)) Implements IStatusModifier.ModifyStatusWithAllTransitions
        For Each item In aEntities
            ModifyStatus(aTargetedStatus.Value, item, True, False, False, Nothing, Nothing, Nothing)
        Next
    End Sub

    Public Sub ModifyStatusWithAllTransitions(aTargetedStatus As Decimal?, aEntities As IEnumerable(Of IStatusChangingEntity), aComment As String) Implements IStatusModifier.ModifyStatusWithAllTransitions
        For Each item In aEntities
            ModifyStatus(aTargetedStatus.Value, item, True, False, False, Nothing, aComment, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' The single entity from the DTO is wrapped in a one-item list, so it follows the same
    ''' per-item call shape as the batch overloads.
    ''' </summary>
    Public Sub ModifyStatusWithAllTransitions(aStatusId As Decimal?, aDto As IDTOWithLifecycle, Optional aSaveChangesIncluded As Boolean = True, Optional aSkipElectronicSignature As Boolean = False, Optional aStatusChangeComment As String = Nothing) Implements IStatusModifier.ModifyStatusWithAllTransitions
        For Each item In New List(Of IStatusChangingEntity) From {aDto.GetEntity(Of IStatusChangingEntity)(Session)}
            ModifyStatus(aStatusId.Value, item, aSaveChangesIncluded, aSkipElectronicSignature, False, Nothing, aStatusChangeComment, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Forwards True along with two Nothing arguments to DeactivateConfigurationObject.
    ''' </summary>
    Public Sub DeactivateConfigurationObjectBypassingElectronicSignature(aConfigurationEntity As IStatusChangingConfigurationEntity) Implements IStatusModifier.DeactivateConfigurationObjectBypassingElectronicSignature
        DeactivateConfigurationObject(aConfigurationEntity, True, Nothing, Nothing)
    End Sub

    Public Function CanUserDoTransition(aUser As RndvUs, aTargetStatusId As Decimal?, aEntity As IStatusChangingEntity, aManualTransition As Boolean) As Boolean
        ' Transitions are loaded before the access check, so GetTransitions runs even when access
        ' is then denied.
        Dim lTransitions As List(Of Transition) = GetTransitions(aTargetStatusId.Value, aEntity, aManualTransition, True)
        If ValidateAccessRight(aEntity, False) Then
            ' Succeeds if at least one candidate transition passes the functional-access check for
            ' this user.
            Return lTransitions.Any(Function(x) ValidateTransitionFA(x, aEntity, aUser, False))
        Else
            Return False
        End If
    End Function

    Public Function CanUserDoTransition(aUser As IUser, aTargetStatusId As Decimal?, aDTOWithLifeCycle As IDTOWithLifecycle, aOnlyManualTransitions As Boolean, ByRef aTrNo As Decimal) As Boolean
        Dim LEntity As IStatusChangingEntity = aDTOWithLifeCycle.GetEntity(Of IStatusChangingEntity)(Session)

        ' Access rights are checked first, so no transitions are loaded for an entity the user may
        ' not touch.
        If Not ValidateAccessRight(LEntity, False) Then
            Return False
        End If

        Dim lTransitions As List(Of Transition) = GetTransitions(aTargetStatusId.Value, LEntity, aOnlyManualTransitions, True)

        Dim lActiveUser = GetActiveUser(aUser.DatabaseUser)

        ' Among the permitted transitions, the lowest TR_NO wins. Example: if transitions 3 and 1
        ' both pass, aTrNo becomes 1.
        Dim lTransition = lTransitions.Where(Function(x) ValidateTransitionFA(x, LEntity, lActiveUser, False)).OrderBy(Function(x) x.RndvLcTr.TR_NO).FirstOrDefault()
        If lTransition IsNot Nothing Then
            aTrNo = lTransition.RndvLcTr.TR_NO
            Return True
        Else
            ' -1 marks that no transition is permitted; the function also returns False in this
            ' case.
            aTrNo = -1
            'Access to transition is prohibited
            Return False
        End If
    End Function

End Class
End Namespace
