' Decides whether the current session may modify an info card attached to a specification, a
' scheduler event or a workflow, and returns an ObjectAuthorization with a result code and, on
' refusal, a message. Each method looks up the card's row and checks its access right. For a
' writable card it then checks the allow-modify flag, and a modifiable card also asks the parent's
' authorization method, so a read-only or restricted parent can block it. When no row is found, or
' the caller asks to judge from the parent only, the card is treated as new: the parent decides
' between NoObject and NotAuthorised, and the stub receives default values. Results are kept per
' stub in one cache field for each parent kind, and the stub's properties are filled from the row
' or the defaults, except on a cache hit.
#Region " Imports "

Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FindStubs
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Managers
Imports LorriVio.SolverWrapper.Common
Imports RnD.LiteralSolver
Imports RnD.Common
Imports RnD.BusinessLayer.EF.Executors
Imports RnD.Security

#End Region

Namespace Authorization

Partial Public Class Authorizer
    Inherits SessionObject

#Region " Methods "

    ''' <summary>
    ''' Authorizes an info card belonging to a specification. Returns Success, NoObject (card not
    ''' stored yet but its parent allows changes), ObjectReadOnly, NoAccess, NotModifiable,
    ''' NotAuthorised, or whatever SetInTransitionAuthorisationResult sets. Throws for an unknown
    ''' allow-modify value or for a new card whose InfoProfileVersion is -1. Pass aGetFromParent
    ''' True to skip the row lookup and judge the card as new from its parent alone.
    ''' </summary>
    Friend Function GetSpecificationInfoCardAuthorization(aInfoCard As InfoCardStub,
                                                          Optional ByVal aGetFromParent As Boolean = False) As ObjectAuthorization

        Dim result As New ObjectAuthorization()
        ' The parent specification is identified only by the card's ParentId and ParentVersion;
        ' this stub is passed to GetSpecificationAuthorization in both the stored-card and the
        ' new-card paths.
        Dim lSpecification As New SpecificationStub

        lSpecification.SpecificationId = aInfoCard.ParentId
        lSpecification.SpecificationVersion = aInfoCard.ParentVersion

        Dim lDBInfoCard As RndvSpIc = Nothing
        ' With aGetFromParent True the row stays Nothing, which sends control into the new-card
        ' branch below even when a stored card exists.
        If (Not aGetFromParent) Then
            ' The row is fetched before the cache is consulted, so this lookup runs on every call,
            ' cache hits included; the key is parent id, parent version, card id and node number.
            lDBInfoCard = Session.Context.RndvSpIc.FindFast(Session.Context, aInfoCard.ParentId, aInfoCard.ParentVersion, aInfoCard.ID, aInfoCard.NodeNumber)
        End If
        ' A cached result is returned as it is, and on a hit the stub's IsActive, Status and other
        ' properties are not refilled. aGetFromParent is not part of the key, so the entry
        ' computed first for a stub also answers later calls made in the other mode.
        If (mSpecificationInfoCardAuthorizationCache.ContainsKey(aInfoCard)) Then
            Return mSpecificationInfoCardAuthorizationCache(aInfoCard)
        Else
            If Not (lDBInfoCard Is Nothing) Then
                ' The access right is tested first. Write leads to the allow-modify check, Read
                ' and NoAccess refuse unless access-right checks are disabled, and any other value
                ' falls through to the status test.
                If lDBInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Write Then
                    Select Case (lDBInfoCard.ALLOW_MODIFY)
                        ' A modifiable card still depends on its specification. Success or
                        ' NoObject from the parent gives Success, ObjectReadOnly is settled by the
                        ' cascade setting and mSpecificationAllowModify, and any other parent
                        ' result refuses the card.
                        Case AllowModify.Yes : Dim lSpecAuth As ObjectAuthorization = GetSpecificationAuthorization(lSpecification)
                            If (lSpecAuth.AuthorizationResult = AuthorizationResult.Success OrElse
                                lSpecAuth.AuthorizationResult = AuthorizationResult.NoObject) Then
                                result.AuthorizationResult = AuthorizationResult.Success
                            ElseIf (lSpecAuth.AuthorizationResult = AuthorizationResult.ObjectReadOnly) Then
                                ' Example: parent ObjectReadOnly, CascadeReadOnly False and
                                ' mSpecificationAllowModify Yes gives Success; the same with
                                ' mSpecificationAllowModify No gives NotAuthorised. With
                                ' CascadeReadOnly True the card is refused whatever that field
                                ' holds, and the message names the specification's SP_VALUE.
                                If (SystemConfiguration.CascadeReadOnly) Then
                                    result.AuthorizationResult = AuthorizationResult.NotAuthorised
                                    result.AuthorizationResultMessage =
                                        String.Format(CustomConstants.Culture,
                                                        "The info card '{0}' can not be modified because the specification '{1}' is read-only.",
                                                        lDBInfoCard.IC_SHORT_DESC, lDBInfoCard.RndvSp.SP_VALUE)
                                ElseIf (mSpecificationAllowModify <> AllowModify.No) Then
                                    result.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    result.AuthorizationResult = AuthorizationResult.NotAuthorised
                                    result.AuthorizationResultMessage =
                                        String.Format(CustomConstants.Culture,
                                                        "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                                        lDBInfoCard.IC_SHORT_DESC)
                                End If
                            Else
                                ' Any other parent result, such as NoAccess or NotAuthorised,
                                ' refuses the card with the generic higher-level message instead
                                ' of passing on the parent's own message.
                                result.AuthorizationResult = AuthorizationResult.NotAuthorised
                                result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                    "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                                    lDBInfoCard.IC_SHORT_DESC)
                            End If
                        ' A card flagged not modifiable is refused with NotModifiable unless the
                        ' session configuration disables the allow-modify check. In either case
                        ' the parent specification is not consulted.
                        Case AllowModify.No : If (Session.Configuration.IsAllowModifyCheckDisabled) Then
                                result.AuthorizationResult = AuthorizationResult.Success
                            Else
                                result.AuthorizationResult = AuthorizationResult.NotModifiable
                                result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                    "The '{0}' info card is not modifiable.",
                                                    lDBInfoCard.IC_SHORT_DESC)
                            End If
                        ' The shared helper fills in the in-transition result and message,
                        ' labelling the object as an info card.
                        Case AllowModify.InTransition : SetInTransitionAuthorisationResult(result, _
                                                                                            "Info card", _
                                                                                            lDBInfoCard.IC_SHORT_DESC)
                        ' Any ALLOW_MODIFY value other than Yes, No or InTransition aborts the
                        ' call. Nothing is cached, so a later call for the same card throws again.
                        Case Else : Throw New InvalidOperationException(
                            String.Format(CustomConstants.Culture,
                                          "The UTSPIC.ALLOW_MODIFY column of the '{0}' info card has an illegal value: '{1}'",
                                          lDBInfoCard.IC_SHORT_DESC,
                                          lDBInfoCard.ALLOW_MODIFY.ToString()))
                    End Select
                ElseIf (lDBInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Read) Then
                    ' Read access yields ObjectReadOnly. With access-right checks disabled the
                    ' card passes, but unlike the Write path neither ALLOW_MODIFY nor the parent
                    ' is checked.
                    If (Session.Configuration.IsAccessRightCheckDisabled) Then
                        result.AuthorizationResult = AuthorizationResult.Success
                    Else
                        result.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                        result.AuthorizationResultMessage =
                            String.Format(CustomConstants.Culture,
                                          "The '{0}' infocard is read-only.",
                                          lDBInfoCard.IC_SHORT_DESC)
                    End If

                ElseIf (lDBInfoCard.AR = Global.RnD.Common.Enums.AccessRight.NoAccess) Then
                    ' NoAccess mirrors the Read case: Success when access-right checks are
                    ' disabled, otherwise NoAccess with a message naming the card.
                    If (Session.Configuration.IsAccessRightCheckDisabled) Then
                        result.AuthorizationResult = AuthorizationResult.Success
                    Else
                        result.AuthorizationResult = AuthorizationResult.NoAccess
                        result.AuthorizationResultMessage =
                            String.Format(CustomConstants.Culture,
                                          "The user does not have access to the following infocard: '{0}'",
                                          lDBInfoCard.IC_SHORT_DESC)
                    End If
                ElseIf (lDBInfoCard.SS = 1000000) Then
                    ' Reached only when AR is none of Write, Read or NoAccess. The card's status
                    ' SS then decides: only the exact value 1000000 grants Success, and any other
                    ' status gives NotAuthorised.
                    result.AuthorizationResult = AuthorizationResult.Success
                Else : result.AuthorizationResult = AuthorizationResult.NotAuthorised
                    result.AuthorizationResultMessage =
                        String.Format(CustomConstants.Culture,
                                        "The user does not have access to the following infocard: '{0}'",
                                        lDBInfoCard.IC_SHORT_DESC)

                End If

                'Setting the infocard variables
                aInfoCard.IsActive = lDBInfoCard.ACTIVE
                ' These assignments run for every stored-row outcome, refused ones included, so
                ' the caller's stub reflects the row even when authorization fails.
                aInfoCard.AllowModify = lDBInfoCard.ALLOW_MODIFY
                aInfoCard.Lifecycle = lDBInfoCard.LC
                aInfoCard.LifeCycleVersion = lDBInfoCard.LC_VERSION
                aInfoCard.LogHistory = lDBInfoCard.LOG_HS
                aInfoCard.Status = lDBInfoCard.SS
                aInfoCard.InfoProfileVersion = lDBInfoCard.IP_VERSION
            Else


                ' There is no stored row, or the caller chose to judge from the parent, so the
                ' card is treated as not existing yet. A permitted parent therefore yields
                ' NoObject rather than Success.
                Dim lSpecAuth As ObjectAuthorization = GetSpecificationAuthorization(lSpecification)
                If (lSpecAuth.AuthorizationResult = AuthorizationResult.Success OrElse
                    lSpecAuth.AuthorizationResult = AuthorizationResult.NoObject) Then
                    result.AuthorizationResult = AuthorizationResult.NoObject
                ElseIf (lSpecAuth.AuthorizationResult = AuthorizationResult.ObjectReadOnly) Then

                    ' The read-only parent case mirrors the stored-card branch. Because no row is
                    ' loaded, the message uses the stub's ShortDescription and its ParentId
                    ' instead of the specification's value.
                    If (SystemConfiguration.CascadeReadOnly) Then
                        result.AuthorizationResult = AuthorizationResult.NotAuthorised
                        result.AuthorizationResultMessage =
                            String.Format(CustomConstants.Culture,
                                            "The info card '{0}' can not be modified because the specification '{1}' is read-only.",
                                            aInfoCard.ShortDescription, aInfoCard.ParentId)

                    ElseIf (mSpecificationAllowModify <> AllowModify.No) Then
                        result.AuthorizationResult = AuthorizationResult.NoObject
                    Else
                        result.AuthorizationResult = AuthorizationResult.NotAuthorised
                        result.AuthorizationResultMessage =
                            String.Format(CustomConstants.Culture,
                                            "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                            aInfoCard.ShortDescription)
                    End If
                Else
                    ' Parent results other than Success, NoObject and ObjectReadOnly refuse the
                    ' new card with the higher-level message.
                    result.AuthorizationResult = AuthorizationResult.NotAuthorised
                    result.AuthorizationResultMessage =
                        String.Format(CustomConstants.Culture,
                                        "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                        aInfoCard.ShortDescription)
                End If

                ' This check comes after the result is computed but before caching. A stub with
                ' InfoProfileVersion -1 throws a BusinessException whatever the parent decided,
                ' and it leaves no cache entry.
                If (aInfoCard.InfoProfileVersion = -1) Then
                    Throw New BusinessException(BusinessError.CANNOT_CREATE_INFO_CARD_WITHOUT_INFORMATION_PROFILE_VALUES)
                End If

                ' A new card takes its active, allow-modify, log-history and status values from
                ' the session's info-card defaults. Lifecycle, LifeCycleVersion and
                ' InfoProfileVersion are left as the caller set them.
                Dim lDefaultVaues As ObjectDefaultValues =
                    New ObjectDefaultValues(Session, ObjectType.InfoCard)
                aInfoCard.IsActive = lDefaultVaues.Active
                aInfoCard.AllowModify = lDefaultVaues.AllowModify
                aInfoCard.LogHistory = lDefaultVaues.LogHistory
                aInfoCard.Status = lDefaultVaues.Status
            End If

            ' Only completed evaluations reach this point. Both branches store their result under
            ' the stub, so the next call for it skips the evaluation.
            mSpecificationInfoCardAuthorizationCache.Add(aInfoCard, result)
            Return result
        End If
    End Function

    ''' <summary>
    ''' Makes the same decision as the specification variant, for an info card on a scheduler event.
    ''' The row comes from RndvSchEvIc, the parent is checked through
    ''' GetSchedulerEventAuthorization, and mSchedulerEventAllowModify settles a read-only event
    ''' when cascading is off. Results go to their own cache, separate from the other two card
    ''' kinds.
    ''' </summary>
    Friend Function GetSchedulerEventInfoCardAuthorization(aInfoCard As InfoCardStub,
                                                           Optional ByVal aGetFromParent As Boolean = False) As ObjectAuthorization

        Dim result As New ObjectAuthorization()
        Dim lEvent As New SchedulerEventStub()

        ' Events are identified by ParentId alone; no parent version is set on the stub or used in
        ' the row lookup.
        lEvent.EventID = aInfoCard.ParentId

        Dim lDBInfoCard As RndvSchEvIc = Nothing
        If (Not aGetFromParent) Then
            ' The lookup key is event id, card id and node number. The lookup runs before the
            ' cache test and is skipped when aGetFromParent is True.
            lDBInfoCard = Session.Context.RndvSchEvIc.FindFast(Session.Context, aInfoCard.ParentId, aInfoCard.ID, aInfoCard.NodeNumber)
        End If
        ' A cache hit returns the stored result and leaves the stub's properties untouched.
        If (mSchedulerEventInfoCardAuthorizationCache.ContainsKey(aInfoCard)) Then
            Return mSchedulerEventInfoCardAuthorizationCache(aInfoCard)
        Else
            If Not (lDBInfoCard Is Nothing) Then
                ' Rights are checked in the same order as for specifications: Write, Read,
                ' NoAccess, then the status value.
                If lDBInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Write Then
                    Select Case (lDBInfoCard.ALLOW_MODIFY)
                        ' For a modifiable card the event's own authorization decides. Success or
                        ' NoObject passes, ObjectReadOnly goes to the cascade rule, and anything
                        ' else refuses.
                        Case AllowModify.Yes : Dim lEventAuth As ObjectAuthorization = GetSchedulerEventAuthorization(lEvent)
                            If (lEventAuth.AuthorizationResult = AuthorizationResult.Success OrElse
                                lEventAuth.AuthorizationResult = AuthorizationResult.NoObject) Then
                                result.AuthorizationResult = AuthorizationResult.Success
                            ElseIf (lEventAuth.AuthorizationResult = AuthorizationResult.ObjectReadOnly) Then
                                ' With cascading on, the message names the event by the TITLE of
                                ' the related RndvSchEv row. With it off, the card passes unless
                                ' mSchedulerEventAllowModify is No.
                                If (SystemConfiguration.CascadeReadOnly) Then
                                    result.AuthorizationResult = AuthorizationResult.NotAuthorised
                                    result.AuthorizationResultMessage =
                                        String.Format(CustomConstants.Culture,
                                                        "The info card '{0}' can not be modified because the Event '{1}' is read-only.",
                                                        lDBInfoCard.IC_SHORT_DESC, lDBInfoCard.RndvSchEv.TITLE)
                                ElseIf (mSchedulerEventAllowModify <> AllowModify.No) Then
                                    result.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    result.AuthorizationResult = AuthorizationResult.NotAuthorised
                                    result.AuthorizationResultMessage =
                                        String.Format(CustomConstants.Culture,
                                                        "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                                        lDBInfoCard.IC_SHORT_DESC)
                                End If
                            Else
                                result.AuthorizationResult = AuthorizationResult.NotAuthorised
                                result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                    "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                                    lDBInfoCard.IC_SHORT_DESC)
                            End If
                        ' The card is NotModifiable unless allow-modify checks are disabled; the
                        ' event is not consulted in either case.
                        Case AllowModify.No : If (Session.Configuration.IsAllowModifyCheckDisabled) Then
                                result.AuthorizationResult = AuthorizationResult.Success
                            Else
                                result.AuthorizationResult = AuthorizationResult.NotModifiable
                                result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                    "The '{0}' info card is not modifiable.",
                                                    lDBInfoCard.IC_SHORT_DESC)
                            End If
                        Case AllowModify.InTransition : SetInTransitionAuthorisationResult(result, _
                                                                                            "Info card", _
                                                                                            lDBInfoCard.IC_SHORT_DESC)
                        ' Unexpected ALLOW_MODIFY values throw here as well, before anything is
                        ' cached.
                        Case Else : Throw New InvalidOperationException(
                            String.Format(CustomConstants.Culture,
                                          "The UTSPIC.ALLOW_MODIFY column of the '{0}' info card has an illegal value: '{1}'",
                                          lDBInfoCard.IC_SHORT_DESC,
                                          lDBInfoCard.ALLOW_MODIFY.ToString()))
                    End Select
                ElseIf (lDBInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Read) Then
                    ' Read and NoAccess rights refuse the card unless access-right checks are
                    ' disabled in the session configuration.
                    If (Session.Configuration.IsAccessRightCheckDisabled) Then
                        result.AuthorizationResult = AuthorizationResult.Success
                    Else
                        result.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                        result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                  "The '{0}' infocard is read-only.",
                                                  lDBInfoCard.IC_SHORT_DESC)
                    End If
                ElseIf (lDBInfoCard.AR = Global.RnD.Common.Enums.AccessRight.NoAccess) Then
                    If (Session.Configuration.IsAccessRightCheckDisabled) Then
                        result.AuthorizationResult = AuthorizationResult.Success
                    Else
                        result.AuthorizationResult = AuthorizationResult.NoAccess
                        result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                  "The user does not have access to the following infocard: '{0}'",
                                                  lDBInfoCard.IC_SHORT_DESC)
                    End If
                ElseIf (lDBInfoCard.SS = 1000000) Then
                    ' Status 1000000 is the only value that grants Success when AR matches none of
                    ' the three rights.
                    result.AuthorizationResult = AuthorizationResult.Success
                Else : result.AuthorizationResult = AuthorizationResult.NotAuthorised
                    result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                  "The user does not have access to the following infocard: '{0}'",
                                                  lDBInfoCard.IC_SHORT_DESC)
                End If

                'Setting the infocard variables
                aInfoCard.IsActive = lDBInfoCard.ACTIVE
                ' The stub receives the row's values for every stored-row outcome, whether granted
                ' or refused.
                aInfoCard.AllowModify = lDBInfoCard.ALLOW_MODIFY
                aInfoCard.Lifecycle = lDBInfoCard.LC
                aInfoCard.LifeCycleVersion = lDBInfoCard.LC_VERSION
                aInfoCard.LogHistory = lDBInfoCard.LOG_HS
                aInfoCard.Status = lDBInfoCard.SS
                aInfoCard.InfoProfileVersion = lDBInfoCard.IP_VERSION
            Else


                ' Without a row the best result is NoObject. Example: event authorization
                ' ObjectReadOnly, CascadeReadOnly False and mSchedulerEventAllowModify Yes gives
                ' NoObject; set that field to No and the card is NotAuthorised.
                Dim lEventAuth As ObjectAuthorization = GetSchedulerEventAuthorization(lEvent)
                If (lEventAuth.AuthorizationResult = AuthorizationResult.Success OrElse
                    lEventAuth.AuthorizationResult = AuthorizationResult.NoObject) Then
                    result.AuthorizationResult = AuthorizationResult.NoObject
                ElseIf (lEventAuth.AuthorizationResult = AuthorizationResult.ObjectReadOnly) Then

                    If (SystemConfiguration.CascadeReadOnly) Then
                        result.AuthorizationResult = AuthorizationResult.NotAuthorised
                        ' The message reports the ParentId because no event row is loaded on this
                        ' path.
                        result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                  "The info card '{0}' can not be modified because the event '{1}' is read-only.",
                                                  aInfoCard.ShortDescription, aInfoCard.ParentId)
                    ElseIf (mSchedulerEventAllowModify <> AllowModify.No) Then
                        result.AuthorizationResult = AuthorizationResult.NoObject
                    Else
                        result.AuthorizationResult = AuthorizationResult.NotAuthorised
                        result.AuthorizationResultMessage =
                            String.Format(CustomConstants.Culture,
                                            "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                            aInfoCard.ShortDescription)
                    End If
                Else
                    result.AuthorizationResult = AuthorizationResult.NotAuthorised
                    result.AuthorizationResultMessage =
                                 String.Format(CustomConstants.Culture,
                                               "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                               aInfoCard.ShortDescription)
                End If

                ' A new event card without information-profile values is rejected after the parent
                ' check, so nothing is cached for it.
                If (aInfoCard.InfoProfileVersion = -1) Then
                    Throw New BusinessException(BusinessError.CANNOT_CREATE_INFO_CARD_WITHOUT_INFORMATION_PROFILE_VALUES)
                End If

                ' The info-card defaults fill active, allow-modify, log-history and status on the
                ' stub.
                Dim lDefaultVaues As ObjectDefaultValues =
                    New ObjectDefaultValues(Session, ObjectType.InfoCard)
                aInfoCard.IsActive = lDefaultVaues.Active
                aInfoCard.AllowModify = lDefaultVaues.AllowModify
                aInfoCard.LogHistory = lDefaultVaues.LogHistory
                aInfoCard.Status = lDefaultVaues.Status
            End If

            ' Stores the computed result so later calls for the same stub return it directly.
            mSchedulerEventInfoCardAuthorizationCache.Add(aInfoCard, result)
            Return result
        End If
    End Function

    ''' <summary>
    ''' Workflow counterpart of the two methods above. The row comes from RndvWfIc, the parent is
    ''' judged by GetWorkflowAuthorization, and mWorkflowAllowModify settles a read-only workflow
    ''' when cascading is off. Results are cached in mWorkflowInfoCardAuthorizationCache.
    ''' </summary>
    Friend Function GetWorkflowInfoCardAuthorization(aInfoCard As InfoCardStub,
                                                     Optional ByVal aGetFromParent As Boolean = False) As ObjectAuthorization

        Dim result As New ObjectAuthorization()
        Dim lWorkflow As New WorkflowStub

        ' Only WorkflowId is set; as with events, the workflow is looked up without a parent
        ' version.
        lWorkflow.WorkflowId = aInfoCard.ParentId

        Dim lDBInfoCard As RndvWfIc = Nothing
        If (Not aGetFromParent) Then
            ' The lookup runs before the cache test on every call. Skipping it with aGetFromParent
            ' forces the new-card path.
            lDBInfoCard = Session.Context.RndvWfIc.FindFast(Session.Context, aInfoCard.ParentId, aInfoCard.ID, aInfoCard.NodeNumber)
        End If
        ' A hit returns the earlier result without refreshing the stub from the row.
        If (mWorkflowInfoCardAuthorizationCache.ContainsKey(aInfoCard)) Then
            Return mWorkflowInfoCardAuthorizationCache(aInfoCard)
        Else
            If Not (lDBInfoCard Is Nothing) Then
                If lDBInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Write Then
                    Select Case (lDBInfoCard.ALLOW_MODIFY)
                        ' The card's own Write right and Yes flag are not enough. The workflow's
                        ' authorization must also be Success or NoObject, or ObjectReadOnly with
                        ' cascading off and mWorkflowAllowModify not No.
                        Case AllowModify.Yes : Dim lWorkFlowAuth As ObjectAuthorization = GetWorkflowAuthorization(lWorkflow)
                            If (lWorkFlowAuth.AuthorizationResult = AuthorizationResult.Success OrElse
                                lWorkFlowAuth.AuthorizationResult = AuthorizationResult.NoObject) Then
                                result.AuthorizationResult = AuthorizationResult.Success
                            ElseIf (lWorkFlowAuth.AuthorizationResult = AuthorizationResult.ObjectReadOnly) Then
                                If (SystemConfiguration.CascadeReadOnly) Then
                                    result.AuthorizationResult = AuthorizationResult.NotAuthorised
                                    ' The refusal names the workflow by WF_VALUE from the related
                                    ' RndvWf row.
                                    result.AuthorizationResultMessage =
                                        String.Format(CustomConstants.Culture,
                                                        "The info card '{0}' can not be modified because the workflow '{1}' is read-only.",
                                                        lDBInfoCard.IC_SHORT_DESC, lDBInfoCard.RndvWf.WF_VALUE)
                                ElseIf (mWorkflowAllowModify <> AllowModify.No) Then
                                    result.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    result.AuthorizationResult = AuthorizationResult.NotAuthorised
                                    result.AuthorizationResultMessage =
                                        String.Format(CustomConstants.Culture,
                                                        "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                                        lDBInfoCard.IC_SHORT_DESC)
                                End If
                            Else
                                result.AuthorizationResult = AuthorizationResult.NotAuthorised
                                result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                    "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                                    lDBInfoCard.IC_SHORT_DESC)
                            End If
                        ' Allow-modify No refuses with NotModifiable unless the check is disabled
                        ' for the session.
                        Case AllowModify.No : If (Session.Configuration.IsAllowModifyCheckDisabled) Then
                                result.AuthorizationResult = AuthorizationResult.Success
                            Else
                                result.AuthorizationResult = AuthorizationResult.NotModifiable
                                result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                    "The '{0}' info card is not modifiable.",
                                                    lDBInfoCard.IC_SHORT_DESC)
                            End If
                        ' The in-transition case is handled by the same helper and label as the
                        ' other two card kinds.
                        Case AllowModify.InTransition : SetInTransitionAuthorisationResult(result, _
                                                                                            "Info card", _
                                                                                            lDBInfoCard.IC_SHORT_DESC)
                        Case Else : Throw New InvalidOperationException(
                            String.Format(CustomConstants.Culture,
                                          "The UTSPIC.ALLOW_MODIFY column of the '{0}' info card has an illegal value: '{1}'",
                                          lDBInfoCard.IC_SHORT_DESC,
                                          lDBInfoCard.ALLOW_MODIFY.ToString()))
                    End Select
                ElseIf (lDBInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Read) Then
                    ' A Read right gives ObjectReadOnly, or Success when access-right checks are
                    ' off.
                    If (Session.Configuration.IsAccessRightCheckDisabled) Then
                        result.AuthorizationResult = AuthorizationResult.Success
                    Else
                        result.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                        result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                  "The '{0}' infocard is read-only.",
                                                  lDBInfoCard.IC_SHORT_DESC)

                    End If

                ElseIf (lDBInfoCard.AR = Global.RnD.Common.Enums.AccessRight.NoAccess) Then
                    ' A NoAccess right gives NoAccess, or Success when access-right checks are
                    ' off.
                    If (Session.Configuration.IsAccessRightCheckDisabled) Then
                        result.AuthorizationResult = AuthorizationResult.Success
                    Else
                        result.AuthorizationResult = AuthorizationResult.NoAccess
                        result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                  "The user does not have access to the following infocard: '{0}'",
                                                  lDBInfoCard.IC_SHORT_DESC)
                    End If
                ElseIf (lDBInfoCard.SS = 1000000) Then
                    ' When the access right is none of the three known values, the status decides,
                    ' and only 1000000 passes.
                    result.AuthorizationResult = AuthorizationResult.Success
                Else : result.AuthorizationResult = AuthorizationResult.NotAuthorised
                    result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                  "The user does not have access to the following infocard: '{0}'",
                                                  lDBInfoCard.IC_SHORT_DESC)
                End If

                'Setting the infocard variables
                aInfoCard.IsActive = lDBInfoCard.ACTIVE
                ' Row values are copied into the stub even when the card was refused.
                aInfoCard.AllowModify = lDBInfoCard.ALLOW_MODIFY
                aInfoCard.Lifecycle = lDBInfoCard.LC
                aInfoCard.LifeCycleVersion = lDBInfoCard.LC_VERSION
                aInfoCard.LogHistory = lDBInfoCard.LOG_HS
                aInfoCard.Status = lDBInfoCard.SS
                aInfoCard.InfoProfileVersion = lDBInfoCard.IP_VERSION
            Else


                ' For a new workflow card the best outcome is NoObject, meaning the parent permits
                ' creating it.
                Dim lWorkFlowAuth As ObjectAuthorization = GetWorkflowAuthorization(lWorkflow)
                If (lWorkFlowAuth.AuthorizationResult = AuthorizationResult.Success OrElse
                    lWorkFlowAuth.AuthorizationResult = AuthorizationResult.NoObject) Then
                    result.AuthorizationResult = AuthorizationResult.NoObject
                ElseIf (lWorkFlowAuth.AuthorizationResult = AuthorizationResult.ObjectReadOnly) Then

                    ' Cascading read-only refuses outright. Otherwise, mWorkflowAllowModify being
                    ' anything but No lets the new card through as NoObject.
                    If (SystemConfiguration.CascadeReadOnly) Then
                        result.AuthorizationResult = AuthorizationResult.NotAuthorised
                        result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                  "The info card '{0}' can not be modified because the workflow '{1}' is read-only.",
                                                  aInfoCard.ShortDescription, aInfoCard.ParentId)
                    ElseIf (mWorkflowAllowModify <> AllowModify.No) Then
                        result.AuthorizationResult = AuthorizationResult.NoObject
                    Else
                        result.AuthorizationResult = AuthorizationResult.NotAuthorised
                        result.AuthorizationResultMessage =
                                        String.Format(CustomConstants.Culture,
                                                      "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                                      aInfoCard.ShortDescription)
                    End If
                Else
                    ' Any other workflow result refuses the card with the higher-level message.
                    result.AuthorizationResult = AuthorizationResult.NotAuthorised
                    result.AuthorizationResultMessage =
                                    String.Format(CustomConstants.Culture,
                                                  "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                                  aInfoCard.ShortDescription)
                End If

                ' Checked after the parent decision; a profile version of -1 throws and nothing is
                ' cached.
                If (aInfoCard.InfoProfileVersion = -1) Then
                    Throw New BusinessException(BusinessError.CANNOT_CREATE_INFO_CARD_WITHOUT_INFORMATION_PROFILE_VALUES)
                End If

                ' The defaults fill the same four properties as in the other two methods, leaving
                ' the lifecycle and profile version unchanged.
                Dim lDefaultVaues As ObjectDefaultValues =
                    New ObjectDefaultValues(Session, ObjectType.InfoCard)
                aInfoCard.IsActive = lDefaultVaues.Active
                aInfoCard.AllowModify = lDefaultVaues.AllowModify
                aInfoCard.LogHistory = lDefaultVaues.LogHistory
                aInfoCard.Status = lDefaultVaues.Status
            End If

            ' The result is cached under the stub for later calls.
            mWorkflowInfoCardAuthorizationCache.Add(aInfoCard, result)
            Return result
        End If
    End Function

#End Region

End Class

End Namespace
