' Status changes for lifecycle entities happen here, all through the shared Session context. The
' two query methods filter the lifecycle transitions down to those the current user may run, and
' GetPreviousStatuses walks transitions backwards. Cancel and approval flows both end in
' ModifyStatus, which checks rules, signature, comment and access rights, then updates the entity,
' logs an event, and drives approvers. When every approver has signed, ModifyStatus calls itself
' to move on to the next status. Any failure restores all tracked entities and is rethrown as an
' AggregateException, and saving is left to the caller unless asked for.
Imports System.Data.Entity.Core.Objects
Imports Microsoft.VisualBasic.CompilerServices
Imports RnD.BusinessLayer.EF.Approver
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.LifeCycle
Imports RnD.BusinessLayer.EF.Security
Imports RnD.BusinessLayer.EF.Series
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Approver
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.LifeCycle
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.SMEE
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.MultiTimezone.NodaTime
Imports RnD.Security.Interfaces
Imports AggregateException = System.AggregateException
Imports Transition = RnD.BusinessLayer.EF.Common.StatusModifier.Transition

Namespace Common

Partial Public Class StatusModifier
    Inherits BusinessObject
    Implements IStatusModifier


#Region "Status Change Methods"


    Public Function GetTransitionsAvailableForTheCurrentUser(ByVal aLifecycle As Decimal?, Optional ByVal aVersion As Decimal = 1) As IQueryable(Of RndvLcTr)
        ' Runs the permission check on each transition from GetTransitions, then keeps only the
        ' underlying RndvLcTr rows.
        Return (From x In GetTransitions(aLifecycle, aVersion) Where IsTransitionPermitted(x)). _
        Select(Function(x) x.RndvLcTr). _
        AsQueryable()
    End Function

    Public Function GetTransitionsForStatusAvailableForTheCurrentUser(ByVal aSsFrom As Decimal?, ByVal aLifecycle As Decimal?, Optional ByVal aVersion As Decimal = 1) As IQueryable(Of RndvLcTr)
        ' Same filtering as above, but starting from the transitions that leave status aSsFrom.
        Return (From x In GetTransitionsForStatus(aSsFrom, aLifecycle, aVersion) Where IsTransitionPermitted(x)). _
        Select(Function(x) x.RndvLcTr). _
        AsQueryable()
    End Function

    Public Sub Cancel(ByVal aObject As IDTOWithLifecycle, ByVal aStartDate As DateTimeOffset?, ByVal aEndDate As DateTimeOffset?)
        ' The DTO is resolved to its tracked entity, so the changes below land in the session
        ' context that is saved at the end.
        Dim lObject = aObject.GetEntity(Of IStatusChangingEntity)(Me.Session)

        ' The status stored under this fixed id is the one applied; if no such status row exists,
        ' the method throws before touching the entity.
        Dim lCanceled = Me.Session.Context.RndvSs.FindFast(Me.Session.Context, 1000026)
        If lCanceled Is Nothing Then
            Throw New BusinessException(Me.GetTranslatedException("NoCancelStatusDefined"))
        End If

        ' Passing False means ModifyStatus does not save, so WHAT and the execution dates below go
        ' into the same SaveChanges call. If the rule set rejects the change, ModifyStatus returns
        ' quietly and the lines below still run.
        ModifyStatus(lCanceled.SS, lObject, False)
        lObject.WHAT = Me.GetCancelingWhat(lObject.GetType)
        Dim lOEntity As IEntityWithExecDates = TryCast(lObject, IEntityWithExecDates)
        If lOEntity IsNot Nothing Then
            ' Only missing dates are filled: an existing start or end date is kept, and a missing
            ' one takes the supplied value or else the client-time-zone current time.
            If Not lOEntity.EXEC_START_DATE.HasValue Then
                lOEntity.EXEC_START_DATE = If(aStartDate.HasValue, aStartDate.Value, TimeZone.ClientTimeZoneNow)
            End If
            If Not lOEntity.EXEC_END_DATE.HasValue Then
                lOEntity.EXEC_END_DATE = If(aEndDate.HasValue, aEndDate.Value, TimeZone.ClientTimeZoneNow)
            End If
        End If
        Me.Session.Context.SaveChanges("Status modified!", False, False, Nothing)
    End Sub

    ''' <summary>
    ''' Gets the previous status starting with the given status in the given Transition list.
    ''' </summary>
    ''' <param name="aStatus">The status to get the previous status for.</param>
    ''' <param name="aAvailableTransitions">The transitions available.</param>
    ''' <param name="aStatuses">Used for recursion - input does not matter.</param>
    Public Sub GetPreviousStatuses(ByVal aStatus As Decimal?, ByVal aAvailableTransitions As List(Of RndvLcTr), ByRef aStatuses As List(Of Decimal?))
        ' A null status ends the walk with the list untouched. Every list entry counts as visited,
        ' including entries passed in by the caller, and the list must not be Nothing.
        If Not aStatus.HasValue Then Return
        For Each lTransition In aAvailableTransitions.Where(Function(aTransition) aTransition.SS_TO = aStatus)
            If Not aStatuses.Contains(lTransition.SS_FROM) Then
                aStatuses.Add(lTransition.SS_FROM)
                ' Depth-first: each new predecessor is added before its own predecessors are
                ' searched. With transitions 1→2, 2→3, 3→2 and aStatus 3, the result is 2, then 1,
                ' then 3. The Contains check stops the 2↔3 cycle from recursing forever.
                GetPreviousStatuses(lTransition.SS_FROM, aAvailableTransitions, aStatuses)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Modifies a given status
    ''' </summary>
    Private Sub ModifyStatus(ByVal aTargetedStatus As Decimal, ByVal aEntity As IStatusChangingEntity, ByVal aSaveChangesOnThisLevel As Boolean, Optional ByVal aBypassElectronicSignatureAndComment As Boolean = False, Optional ByVal aOnlyManualTransitions As Boolean = False, Optional ByVal aCredentials As UserCredentialsDTO = Nothing, Optional aComment As String = Nothing, Optional aApprovalWhat As What? = Nothing)
        Dim lEntity As IStatusChangingEntity = aEntity
        ' Throws a BusinessException if the target status does not exist, before any validation or
        ' change.
        Dim lStatus As RndvSs = GetStatus(aTargetedStatus)

        ' Rules are looked up for the real entity type rather than a proxy type, and StatusTo must
        ' be set before Validate so the status-transition rules see the target.
        Dim lValidator As RuleSet = LifeCycleValidator.GetRules(ObjectContext.GetObjectType(lEntity.GetType), RuleType.StatusTransition, Me.Session, lEntity)
        With lValidator.Context
            .StatusTo = lStatus.SS
        End With
        ' A failed rule validation returns without changing, logging or saving anything, and
        ' raises no exception.
        If Not lValidator.Validate Then
            Return
        End If

        ' get the complete transition from selected status to target status
        Dim lTransitions As List(Of Transition) = GetTransitions(aTargetedStatus, lEntity, aOnlyManualTransitions, False)

        Dim lUser As RndvUs = Nothing

        ' The recursive approval call passes True here, so the automatic follow-up transition asks
        ' for neither a signature nor a comment.
        If Not aBypassElectronicSignatureAndComment Then
            ' checks for electronic signature. if not process is aborted
            lUser = VerifyElectronicSignature(lTransitions, aCredentials, lEntity, aComment)
            VerifyRequiredComment(lTransitions, aComment)
        End If

        If lUser Is Nothing Then
            ' Without a verified signer, the database user of the session is taken as the acting
            ' user for approvals and transition checks.
            lUser = GetActiveUser(Me.Session.User.DatabaseUser)
        End If

        Dim lExceptions As New List(Of Exception)

        Try
            ' Throws when the user's profiles match none of the entity's access rights; the catch
            ' below turns that into an AggregateException.
            ValidateAccessRight(lEntity, True)
            ' now process the given complete transition to check whether if all statuses are available
            ' if one is not available then the whole process is aborted.
            Dim lTransition As Transition = lTransitions.FirstOrDefault(Function(x) x.RndvLcTr.SS_TO = aTargetedStatus)

            ' If no transition in the computed path ends at the target status, nothing changes, no
            ' event is written and nothing is saved.
            If lTransition IsNot Nothing Then
                Dim lFromStatus As Decimal = lTransition.RndvLcTr.SS_FROM
                Dim lToStatus As Decimal = lTransition.RndvLcTr.SS_TO

                ValidateTransitionFA(lTransition, lEntity, lUser, True)
                ' Both flags compare the entity's current ACTIVE with the target status, so they
                ' must be computed before ACTIVE is overwritten below. For example, entity ACTIVE
                ' True and status ACTIVE False gives lDeactivated.
                Dim lDeactivated As Boolean = (lEntity.ACTIVE = NullableBool.True AndAlso lStatus.ACTIVE = NullableBool.False)
                Dim lActivated As Boolean = (lEntity.ACTIVE = NullableBool.False AndAlso lStatus.ACTIVE = NullableBool.True)

                Dim lNewObject As IStatusChangingConfigurationEntity = TryCast(lEntity, IStatusChangingConfigurationEntity)
                If lNewObject IsNot Nothing Then
                    If lActivated Then
                        SetEffectiveFromDate(lNewObject, TimeZone.ClientTimeZoneNow)
                    End If

                    If lDeactivated Then
                        SetEffectiveTillDate(lNewObject, TimeZone.ClientTimeZoneNow)
                    End If

                    ' create a historic version of the entity.
                    Dim lOldObject As IStatusChangingConfigurationEntity = Nothing
                    If lActivated Then
                        ' A historic copy is made only when the entity becomes active;
                        ' deactivation just sets the till date.
                        lOldObject = DeactivateOldEntity(lNewObject, aBypassElectronicSignatureAndComment, aCredentials, aComment)
                    End If

                    ' as nasty as the names are: We just copy the assignment frequency from the active object to the historic one
                    ' no need to validate, the historic object will not be saved - only used for binary diff
                    If lOldObject IsNot Nothing Then
                        CopyAssignmentFrequency(lNewObject, lOldObject)
                    End If
                End If

                ' The entity takes ACTIVE, ALLOW_MODIFY and SS straight from the target status
                ' definition.
                lEntity.ACTIVE = lStatus.ACTIVE
                lEntity.ALLOW_MODIFY = lStatus.ALLOW_MODIFY
                lEntity.SS = lStatus.SS

                Dim lStatusTransitionType As NullableBool = lTransition.RndvLcTr.TR_ONLYMANUAL

                If Not aApprovalWhat.HasValue Then
                    ' An explicit approval What from the caller overrides the What derived from
                    ' the transition type.
                    lEntity.WHAT = GetStatusChangeWhat(lStatusTransitionType, lStatus).ToString
                Else
                    lEntity.WHAT = aApprovalWhat.ToString()
                End If

                ' SS already holds the new status here, so the event records the old status, the
                ' new status and the transition number.
                Me.InsertStatusChangeEvent(lEntity, lFromStatus, lTransition.RndvLcTr.TR_NO)
                If TypeOf lEntity Is IHasLastStatusChange Then

                    Dim lApprover As IEntityApprover = EntityApproverFactory.GetEntityApprover(lEntity)
                    If lApprover IsNot Nothing Then
                        Try
                        ' The effective-from date is filled when entering an active state, and the
                        ' effective-till date when leaving one.
                        If VerifyIsActiveState(lToStatus) Then
                            lApprover.FillEffectiveFrom()
                        ElseIf VerifyIsActiveState(lFromStatus) Then
                            lApprover.FillEffectiveTill()
                        End If

                        ' Transitions leaving the newly reached status decide whether approvers
                        ' must sign before the next step.
                        Dim lNextTransitions As List(Of Transition) = GetNextTransitions(aTargetedStatus, lEntity, False, False)
                        If VerifySignOffRequired(lNextTransitions) Then

                            lApprover.FillApprovers(lFromStatus, lToStatus)

                            'if sign is required action cannot be by business rules.
                            Dim lIsSignRequired As Boolean = False

                            ' Takes the first sign-off transition whose target is not a rejected
                            ' status. If none exists, it falls back to the first transition into
                            ' an approved status, and lIsSignRequired stays False.
                            Dim lTransitionToRejectState As Transition = lNextTransitions.FirstOrDefault(Function(x) x.RndvLcTr.SIGNOFF_REQUIRED = NullableBool.True AndAlso Not x.RndvLcTr.StatusToDef.REJECTED = NullableBool.True)

                            If lTransitionToRejectState Is Nothing Then
                                lTransitionToRejectState = lNextTransitions.FirstOrDefault(Function(transition) transition.RndvLcTr.StatusToDef.APPROVED = NullableBool.True)
                            Else
                                'that means that action transition to reject state is a system defined action.
                                lIsSignRequired = lTransitionToRejectState.RndvLcTr.SIGN_REQUIRED = NullableBool.True
                            End If

                            ' AndAlso short-circuits: when a signature is required,
                            ' SetPassedProperty is not called for this user and WHAT becomes
                            ' pending.
                            If lIsSignRequired = False AndAlso lApprover.SetPassedProperty(lUser, True, Nothing) Then
                                lEntity.WHAT = If(aApprovalWhat, What.APPROVER_SIGNED).GetDescription()
                            Else
                                lEntity.WHAT = If(aApprovalWhat, What.APPROVER_PENDING).GetDescription()
                            End If

                            If (lApprover.HasEverybodyApproved()) AndAlso lTransitionToRejectState IsNot Nothing Then
                                Dim lTargetedStatusRejected As Decimal = lTransitionToRejectState.RndvLcTr.SS_TO
                                If VerifyIsRejectState(lTargetedStatusRejected) = False Then
                                    lEntity.WHAT = What.APPROVER_APPROVED.GetDescription()
                                End If
                                If lApprover.IsPendingApproval Then
                                    lApprover.ClearApproval(False)
                                End If
                                ' Recurses into the chosen target status without saving and
                                ' without signature checks. Any exception inside it comes back as
                                ' an AggregateException, which the outer catch wraps again.
                                ModifyStatus(lTargetedStatusRejected, lEntity, False, True, False, Nothing, Nothing, What.APPROVER_SIGNED)
                            End If
                        End If
                        lApprover.FillLastStatusChange()
                        Finally
                        ' The approver is disposed even when the approval steps throw.
                        lApprover.Dispose()
                        End Try
                    End If
                End If

                'is EffectiveFrom/EffectiveTill config object
                If TypeOf (lEntity) Is ISupportsOperationalDeactivating AndAlso TypeOf lEntity Is IEntityWithEffectiveDates Then
                    Dim lConfigObject As IEntityWithEffectiveDates = DirectCast(lEntity, IEntityWithEffectiveDates)
                    If VerifyIsActiveState(lToStatus) Then
                        SetEffectiveFromDate(lConfigObject, TimeZone.ClientTimeZoneNow)
                    ElseIf VerifyIsActiveState(lFromStatus) Then
                        SetEffectiveTillDate(lConfigObject, TimeZone.ClientTimeZoneNow)
                    End If
                End If

                If aSaveChangesOnThisLevel Then
                    ' The caller's comment, when not blank, becomes the save message.
                    Session.Context.SaveChanges(If(String.IsNullOrWhiteSpace(aComment), "Status modified!", aComment), False, False, Nothing)
                End If
            End If

        Catch lException As Exception
            ' Every tracked entity in the context is restored, not just this one, so a failed
            ' change leaves no partial edits behind.
            EntityFactoryExtensions.RestoreAllEntities(Session.Context)
            lExceptions.Add(lException)
        End Try
        ' we want status update for all entities being in the selection or throw
        If lExceptions.Any() Then
            Throw New AggregateException(lExceptions)
        End If
    End Sub

    Private Function ValidateAccessRight(ByVal aEntityWAr As IEntity, Optional ByVal aThrowForInvalid As Boolean = False) As Boolean
        ' Returns True when access is granted or not restricted. Otherwise it returns False, or
        ' throws when aThrowForInvalid is set.
        Dim lEntityWAr As IEntityWithAccessRights = TryCast(aEntityWAr, IEntityWithAccessRights)
        ' Entities without access rights, or with AccessRight.Undefined, always pass. The rights'
        ' user profiles are compared by id with the session's Session.UserProfiles.
        If lEntityWAr IsNot Nothing AndAlso lEntityWAr.AccessRight <> Global.RnD.Common.Enums.AccessRight.Undefined Then
            'Lets check if the user has the necessary permissions
            If lEntityWAr.AccessRights.Any(Function(x) Session.UserProfiles.Any(Function(y) y = x.UP)) Then
                Return True
            Else
                If aThrowForInvalid Then
                    Throw New BusinessException(String.Format(Me.GetTranslatedException("StatusChangeFailed")))
                Else
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Inserts an entity status change into EVENT table.
    ''' </summary>
    Private Sub InsertStatusChangeEvent(ByVal aEntity As IEntityWithLifecycle, ByVal aStatusFrom As Decimal?, ByVal aTrNo As Decimal)
        ' Five key/value pairs travel with the event: lifecycle version, from status, to status,
        ' lifecycle and transition number.
        Dim lAdditionalInformation(0 To 4) As CustomKeyValuePair(Of String, Object)

        lAdditionalInformation(0) = New CustomKeyValuePair(Of String, Object)("VERSION", aEntity.LC_VERSION)
        lAdditionalInformation(1) = New CustomKeyValuePair(Of String, Object)("SS_FROM", aStatusFrom)
        lAdditionalInformation(2) = New CustomKeyValuePair(Of String, Object)("SS_TO", aEntity.SS)
        lAdditionalInformation(3) = New CustomKeyValuePair(Of String, Object)("LC", aEntity.LC)
        lAdditionalInformation(4) = New CustomKeyValuePair(Of String, Object)("TR_NO", aTrNo)


        ' The event is created for the entity with an empty text and inserted into the session's
        ' event tree in the same session.
        Me.Session.EventTree.Insert(Me.Session, EventFactory.Create(aEntity, EventType.ObjectStatusChanged, String.Empty, lAdditionalInformation))

    End Sub

    ''' <summary>
    ''' Copies the assignment frequency fro the active object to the historic one to make the binary diff more accurate.
    ''' </summary>
    Private Sub CopyAssignmentFrequency(ByVal aActiveObject As IStatusChangingConfigurationEntity, ByVal aHistoricObject As IStatusChangingConfigurationEntity)
        ' Only the immediate base type is compared, so a match requires the runtime type to derive
        ' directly from one of these classes. Any other type copies nothing.
        Dim lObjectType As Type = aActiveObject.GetType.BaseType
        If lObjectType Is GetType(SampleTypeRecord) Then
            ' The sample-type and request-template handlers need the session context, while the
            ' other three are created without it.
            Dim lHandler As New SampleTypeAssignmentFrequencyHandler(Me.Session.Context)
            lHandler.CopyAssignmentFrequencyData(DirectCast(aActiveObject, SampleTypeRecord), DirectCast(aHistoricObject, SampleTypeRecord))
        ElseIf lObjectType Is GetType(RequestTemplateRecord) Then
            Dim lHandler As New RequestTypeAssignmentFrequencyHandler(Me.Session.Context)
            lHandler.CopyAssignmentFrequencyData(DirectCast(aActiveObject, RequestTemplateRecord), DirectCast(aHistoricObject, RequestTemplateRecord))
        ElseIf lObjectType Is GetType(RndvPp) Then
            Dim lHandler As New ParameterProfileAssignmentFrequencyHandler
            lHandler.CopyAssignmentFrequencyData(DirectCast(aActiveObject, RndvPp), DirectCast(aHistoricObject, RndvPp))
        ElseIf lObjectType Is GetType(RndvPr) Then
            Dim lHandler As New ParameterDefinitionAssignmentFrequencyHandler
            lHandler.CopyAssignmentFrequencyData(DirectCast(aActiveObject, RndvPr), DirectCast(aHistoricObject, RndvPr))
        ElseIf lObjectType Is GetType(RndvFr) Then
            Dim lHandler As New FrameAssignmentFrequencyHandler
            lHandler.CopyAssignmentFrequencyData(DirectCast(aActiveObject, RndvFr), DirectCast(aHistoricObject, RndvFr))
        End If
    End Sub

    Private Function GetStatus(ByVal aTargetedStatus As Decimal) As RndvSs
        ' Looks the status up by id in the session context; the translated message receives the
        ' missing id.
        Dim lStatusDef As RndvSs = Me.Session.Context.RndvSs.FindFast(Me.Session.Context, aTargetedStatus)
        If lStatusDef IsNot Nothing Then
            Return lStatusDef
        End If
        Throw New BusinessException(String.Format(GetTranslatedException("NoStatusDefined"), aTargetedStatus))
    End Function

#End Region


End Class
End Namespace
