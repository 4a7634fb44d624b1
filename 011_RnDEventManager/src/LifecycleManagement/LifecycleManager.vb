' Drives a domain object through its configured lifecycle in response to an event, repeatedly
' picking the first status transition whose condition holds, applying it and running its custom
' actions until none applies. Candidate transitions come from the session cache, except in the
' initial status, where one synthetic unconditional transition is built instead. Conditions and
' actions are custom functions resolved by name and run against a custom context that carries the
' transition's from and to statuses. Workflow entities add a gate based on whether the step for
' the current status has reported its end. A shared cache records events whose evaluation was
' stopped by a transition flag, so later evaluations for that event in the same transaction do
' nothing.
Imports System.Configuration
Imports LorriVio.Logger
Imports RnD.API
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.CustomizationHelpers
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Approver
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.CustomFunctions
Imports RnD.Common.Interfaces
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.Interfaces

Namespace LifecycleManagement

    Public Class LifecycleManager
        Inherits SessionObject

        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(LifecycleManager))

        Private mCustomizationHelper As CustomizationHelper = Nothing
        Private mAccessRights As AccessRightsManager = Nothing
        ''' <summary>
        ''' Shared across all instances, so a stop recorded by one manager is seen by every other
        ''' manager evaluating the same event and transaction.
        ''' </summary>
        Private Shared mStopFurtherEvaluationObjectCache As StopFurtherEvaluationObjectCache = New StopFurtherEvaluationObjectCache()

        ''' <summary>
        ''' Read once per instance from app settings, defaulting to 50; a non-numeric setting makes
        ''' Convert.ToInt32 throw during construction. It is the path length after which each
        ''' further transition triggers a loop check.
        ''' </summary>
        Private mNumberOfTransitions As Integer = If(ConfigurationManager.AppSettings("NumberOfTransitions") IsNot Nothing, Convert.ToInt32(ConfigurationManager.AppSettings("NumberOfTransitions")), 50)

        Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
            sLogger.Info("LifecycleManager instance created.")
            mAccessRights = New AccessRightsManager(aSession)
        End Sub

        ''' <summary>
        ''' The loop ends only through Exit Do or an exception: either no valid transition remains,
        ''' a transition carries the stop flag, or the loop detector fires. Each iteration changes
        ''' status before running actions, so actions and the next condition check see the new
        ''' status.
        ''' </summary>
        Public Sub EvaluateLifecycle(aDomainObject As DomainModel.DomainObjectWithLifecycle, aEvent As Model.IEventData)
            sLogger.Info("Domain object lifecycle evaluation is starting...")


            ' DirectCast throws InvalidCastException if the caller passes another IEventData
            ' implementation.
            Dim lEvent As RnD.BusinessLayer.EF.EventManager.EventData = DirectCast(aEvent, RnD.BusinessLayer.EF.EventManager.EventData)


            If Not EvaluationNeedsToBeStopped(aEvent) Then

                Dim lStatusTransition As StatusTransition

                ' Evaluate status transitions until no status transition is possible.
                Do
                    ' Get possible status transition and check the condition.
                    lStatusTransition = GetValidStatusTransition(aDomainObject, lEvent)

                    ' No status transition available, domain object status changes are over.
                    If lStatusTransition Is Nothing Then
                        ' Set the current lifecycle restrictions
                        ' into new object copy
                        sLogger.Info("No valid status transitions can be found.")
                        ' Only done on this exit; leaving through the stop flag keeps the
                        ' ALLOW_MODIFY value ChangeStatus last wrote.
                        aDomainObject.Entity.ALLOW_MODIFY = aDomainObject.Status.ALLOW_MODIFY
                        Exit Do
                    End If

                    ' Change the status of DO.
                    ChangeStatus(aDomainObject, lStatusTransition.Entity.SS_FROM, lStatusTransition.Entity.SS_TO)

                    ' Example with the default of 50: the first 50 transitions are only recorded;
                    ' from the 51st on, every transition passes the whole path to the loop
                    ' detector, and a positive result throws before that transition's actions run.
                    aDomainObject.Entity.LifeCycleEvaluationPath.Add(lStatusTransition.Entity.SS_TO)
                    If aDomainObject.Entity.LifeCycleEvaluationPath.Count > mNumberOfTransitions Then
                        If LifecycleInfiniteLoopDetector.CheckLoop(aDomainObject.Entity.LifeCycleEvaluationPath) Then
                            sLogger.Error($"Infinite loop detected for entity '{aDomainObject.GetType().ToString()}' with lifecycle path '{String.Join(", ", aDomainObject.Entity.LifeCycleEvaluationPath.ToArray())}'")
                            Throw New BusinessException(GetTranslatedException("InfiniteLoopDetected"))
                        End If
                    End If

                    sLogger.Info("Triggering StatusChanged event.")

                    ' Actions run after the status change and loop check but before the stop flag
                    ' is examined, so a stopping transition still executes its actions.
                    ExecuteTransitionActions(lStatusTransition, lEvent, aDomainObject)

                    If StopFurtherEvaluation(lStatusTransition) Then
                        ' The event is remembered so that EvaluationNeedsToBeStopped skips any
                        ' later evaluation triggered by it.
                        mStopFurtherEvaluationObjectCache.AddToCache(aEvent)
                        Exit Do
                    End If
                Loop While lStatusTransition IsNot Nothing
            End If

            ' Reached only on normal completion; when the loop detector or a condition or action
            ' throws, the recorded path is left as it is.
            aDomainObject.Entity.LifeCycleEvaluationPath.Clear()

            sLogger.Info("Domain object lifecycle evaluation is done.")
        End Sub

        Private Function StopFurtherEvaluation(lStatusTransition As StatusTransition) As Boolean
            Return lStatusTransition.Entity.STOP_FURTHER_EVAL = NullableBool.Yes
        End Function

        Private Function EvaluationNeedsToBeStopped(aEvent As Model.IEventData) As Boolean
            ' The lookup is keyed by the event together with the current session's transaction id.
            Return mStopFurtherEvaluationObjectCache.IsTransactionNeedsToBeStoppedFor(aEvent, Session.TransactionId)
        End Function

        ''' <summary>
        ''' Actions run in list order and each one is resolved and executed separately; an exception
        ''' from one action stops the rest.
        ''' </summary>
        Public Sub ExecuteTransitionActions(aStatusTransition As StatusTransition, aEvent As BusinessLayer.EF.EventManager.EventData,
                                             aDomainObject As DomainModel.DomainObjectWithLifecycle)

            sLogger.DebugFormat("There are {0} transition actions to be executed.", aStatusTransition.Actions.Count)

            ' INITIAL_STATUS is the initial status, the same one handled by
            ' GetPossibleStatusTransitionsTreatInitialStatus. Leaving it never runs actions, even
            ' configured ones.
            If aStatusTransition.Entity.SS_FROM = RnD.Common.Constant.DBConstants.INITIAL_STATUS Then
                If aStatusTransition.Actions.Count > 0 Then
                    sLogger.Debug("Domain object is in initial status ('@~'), configured transition actions won't be executed.")
                Else
                    sLogger.Debug("Domain object is in initial status ('@~'), no transition actions can be executed.")
                End If
            Else
                sLogger.Debug("Executing transition actions...")

                For Each lTransitionAction In aStatusTransition.Actions
                    ExecuteTransitionAction(lTransitionAction, aEvent, aDomainObject, aStatusTransition.Entity)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Gates transitions of workflow entities on their steps: the first step whose STEP_SS
        ''' equals the transition's SS_FROM decides. Example: a step with STEP_SS = 3 and no
        ''' EXEC_END_DATE blocks every transition from status 3; once its end date is set, or when
        ''' no step has STEP_SS = 3, the transition is allowed.
        ''' </summary>
        Private Function EvaluateWorkflow(aEntity As RnD.Model.EF.RndvWf, aStatusTransition As StatusTransition) As Boolean
            If aStatusTransition.Entity.SS_FROM = RnD.Common.Constant.DBConstants.INITIAL_STATUS Then
                Return True
            Else
                ' Workflow's status transition is from original status to 'I' - Initiated.
                Dim lStepInitiated = aEntity.RndvWfIcs.FirstOrDefault(
                    Function(s) s.STEP_SS.HasValue AndAlso s.STEP_SS.Value = aStatusTransition.Entity.SS_FROM)

                If lStepInitiated Is Nothing Then
                    Return True
                ElseIf lStepInitiated.EXEC_END_DATE IsNot Nothing Then
                    'status transition is allowed only if step end is reported
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' The initial status short-circuits to True; otherwise the workflow gate runs first, then
        ''' the named custom condition, if any. An empty condition string counts as no condition,
        ''' while a name that cannot be resolved throws EventManagerException.
        ''' </summary>
        Friend Function EvaluateCondition(aStatusTransition As StatusTransition, aDomainObject As DomainModel.DomainObjectWithLifecycle, aEvent As BusinessLayer.EF.EventManager.EventData) As Boolean
            sLogger.Debug("Evaluating status transition condition...")

            Dim lLcTr As RndvLcTr = aStatusTransition.Entity

            If lLcTr.SS_FROM = RnD.Common.Constant.DBConstants.INITIAL_STATUS Then
                If String.IsNullOrEmpty(lLcTr.CONDITION) Then
                    sLogger.Debug("Domain object is in system status ('SY'), transition is always possible.")
                Else
                    sLogger.Debug("Domain object is in system status ('SY'), transition condition won't be evaluated.")
                End If

                Return True
            End If

            If (TypeOf (aDomainObject.OriginalEntity) Is RnD.Model.EF.RndvWf) Then
                If (EvaluateWorkflow(aDomainObject.OriginalEntity, aStatusTransition) = False) Then
                    Return False
                End If
            End If

            If String.IsNullOrEmpty(lLcTr.CONDITION) Then
                Return True
            Else
                Dim lCustomFunction As ICustomCondition(Of ICustomContext) = Session.CustomFunctionResolver.GetCustomFunction(Of ICustomCondition(Of ICustomContext))(lLcTr.CONDITION)

                Dim lEventManagerAPI As IEventManagerAPI = Session.CustomizationObjectFactory.EventManagerAPI

                If lCustomFunction Is Nothing Then Throw New EventManagerException($"Custom condition with short description '{lLcTr.CONDITION}' not found!")
                ' The context is built from the customization object of OriginalEntity and the
                ' event, then told which transition is being tested so the condition can read
                ' SS_FROM and SS_TO.
                Dim lCustomizationObject As RnD.Model.Interfaces.ICustomizationObjectWithLifeCycle = CustomizationHelper.GetCustomizationObject(aDomainObject.OriginalEntity)
                Dim lCustomContext As RnD.Model.ICustomContext = lEventManagerAPI.GetCustomContext(lCustomizationObject, aEvent)
                DirectCast(lCustomContext, Model.IExtendedCustomContext).SetTransitionStatus(lLcTr.SS_FROM, lLcTr.SS_TO)

                Dim lResult As Boolean

                ' The scope wraps only the custom code and is disposed even when the condition
                ' throws.
                Using lCustomCodeStopper = New CustomCodeStopwatchScope(Session, lCustomFunction)
                    lResult = lCustomFunction.Execute(lCustomContext)
                End Using

                Return lResult
            End If
        End Function

        ''' <summary>
        ''' Returns the first transition, in the order the list provides, whose condition holds, so
        ''' list order sets priority between competing transitions. Returns Nothing when the list is
        ''' empty or no condition is fulfilled.
        ''' </summary>
        Private Function GetValidStatusTransition(aDomainObject As DomainModel.DomainObjectWithLifecycle, aEvent As BusinessLayer.EF.EventManager.EventData) As StatusTransition
            sLogger.Debug("Analyzing possible lifecycle status transitions...")

            ' Entity change auto-detection stays off during the lookup and every condition
            ' evaluation, including custom condition code run inside this scope.
            Using New DisableAutoDetectChangesScope(Session.Context)
                Dim lStatusTransitions As List(Of RndvLcTr) = GetPossibleStatusTransitionsTreatInitialStatus(aDomainObject)

                If lStatusTransitions.Count = 0 Then
                    sLogger.DebugFormat("There are no status transition defined for lifecycle '{0}'", aDomainObject.Lifecycle)
                    Return Nothing
                Else
                    sLogger.InfoFormat("Total number of transitions for lifecycle '{0}' is {1}.", aDomainObject.Lifecycle, lStatusTransitions.Count)
                End If

                ' Check the conditions on the lifecycle transmission — take the first with satisfied condition.
                Dim lLcTrEnumerator As List(Of RndvLcTr).Enumerator = lStatusTransitions.GetEnumerator()
                ' Holds the last transition tried even when its condition failed, which is why the
                ' result below depends on lConditionFulfilled rather than on this variable.
                Dim lStatusTransition As StatusTransition = Nothing
                Dim lConditionFulfilled As Boolean = False

                While lConditionFulfilled = False AndAlso lLcTrEnumerator.MoveNext()

                    lStatusTransition = New StatusTransition(Session, lLcTrEnumerator.Current)

                    sLogger.DebugFormat("Evaluating lifecycle transition condition: '{0}' -'{1}'-> '{2}'.",
                                        lLcTrEnumerator.Current.SS_FROM, lLcTrEnumerator.Current.CONDITION, lLcTrEnumerator.Current.SS_TO)

                    ' If a lifecycle transition has no condition, it is always possible.
                    If lStatusTransition.Entity.CONDITION Is Nothing Then
                        ' Only a Nothing condition takes this branch; an empty string goes to
                        ' EvaluateCondition, which applies the same workflow gate and then returns
                        ' True.
                        If (TypeOf (aDomainObject.OriginalEntity) Is RndvWf) Then
                            lConditionFulfilled = EvaluateWorkflow(aDomainObject.OriginalEntity, lStatusTransition)
                        Else
                            lConditionFulfilled = True
                        End If
                    Else
                        lConditionFulfilled = EvaluateCondition(lStatusTransition, aDomainObject, aEvent)
                    End If

                    If lConditionFulfilled = False Then
                        sLogger.Debug("Condition was not fulfilled, trying next transition.")
                    End If
                End While

                If lConditionFulfilled = False Then
                    sLogger.Debug("None of the conditions have been fulfilled.")
                    Return Nothing
                Else
                    sLogger.Debug("All possible lifecycle status transitions were analyzed.")
                    Return lStatusTransition
                End If
            End Using
        End Function

        ''' <summary>
        ''' Example: an entity whose SS equals INITIAL_STATUS gets a one-item list with SS_FROM =
        ''' INITIAL_STATUS, SS_TO = AFTER_INITIAL_STATUS and no condition, so
        ''' GetValidStatusTransition accepts it for non-workflow entities and EvaluateCondition
        ''' would return True.
        ''' </summary>
        Private Function GetPossibleStatusTransitionsTreatInitialStatus(aDomainObject As DomainModel.DomainObjectWithLifecycle) As List(Of RndvLcTr)
            ' The initial status is never looked up in the cache. It always yields one synthetic
            ' transition to AFTER_INITIAL_STATUS with no condition.
            If aDomainObject.Entity.SS = RnD.Common.Constant.DBConstants.INITIAL_STATUS Then
                Dim lInitialTransition = New List(Of RndvLcTr)
                Dim lTrans = New Model.EF.RndvLcTr With {
                        .SS_FROM = RnD.Common.Constant.DBConstants.INITIAL_STATUS,
                        .SS_TO = RnD.Common.Constant.DBConstants.AFTER_INITIAL_STATUS
                    }
                lInitialTransition.Add(lTrans)
                Return lInitialTransition
            Else
                Return GetPossibleStatusTransitions(aDomainObject)
            End If
        End Function

        ''' <summary>
        ''' Returns the list of the possible status transitions for a given status of domain object.
        ''' </summary>
        ''' <param name="aDomainObjectWithLifecycle">Domain object</param>
        ''' <returns></returns>
        Private Function GetPossibleStatusTransitions(aDomainObjectWithLifecycle As DomainModel.DomainObjectWithLifecycle) As List(Of RndvLcTr)
            ' The cache picks the transitions for the entity's current status and lifecycle; the
            ' order of this list decides which fulfilled transition wins.
            Return Session.Cache.GetLifecycleTransitions(aDomainObjectWithLifecycle.Entity, Session.Context)
        End Function

        ''' <summary>
        ''' Executes the status transition on the domain object (changes the status and raises the status changed).
        ''' </summary>
        ''' <param name="aDomainObjectWithLifecycle">Domain object</param>
        ''' <param name="aFromStatus">From status</param>
        ''' <param name="aToStatus">To status</param>
        Private Sub ChangeStatus(aDomainObjectWithLifecycle As DomainModel.DomainObjectWithLifecycle, aFromStatus As Decimal, aToStatus As Decimal)
            If sLogger.IsInfoEnabled Then
                sLogger.InfoFormat("Performing Status change from '{0}' to '{1}'.", aFromStatus, aToStatus)
            End If

            ' An unknown target status aborts with a database-category BusinessException before
            ' anything is updated.
            Dim lRndvSs = Session.Context.RndvSs.FindFast(Session.Context, aToStatus)

            If lRndvSs Is Nothing Then
                Throw New BusinessException(String.Format("Status not found: {0}", aToStatus), BusinessError.DatabaseError)
            End If

            Dim lCustomizationObject As RnD.Model.Interfaces.ICustomizationObjectWithLifeCycle = CustomizationHelper.GetCustomizationObject(aDomainObjectWithLifecycle.OriginalEntity)

            ' The customization object is updated through the event manager API first, then the
            ' entity fields below receive the same SS, ACTIVE and ALLOW_MODIFY values.
            Session.CustomizationObjectFactory.EventManagerAPI.UpdateStatus(lCustomizationObject, lRndvSs.SS, lRndvSs.DESCRIPTION, lRndvSs.ACTIVE, lRndvSs.ALLOW_MODIFY)
            sLogger.DebugFormat("New Status details: SS='{0}', ACTIVE='{1}', ALLOW_MODIFY='{2}'", lRndvSs.SS, lRndvSs.ACTIVE, lRndvSs.ALLOW_MODIFY)

            aDomainObjectWithLifecycle.Entity.SS = lRndvSs.SS
            aDomainObjectWithLifecycle.Entity.ACTIVE = lRndvSs.ACTIVE  'needed for the flag in handling
            aDomainObjectWithLifecycle.Entity.ALLOW_MODIFY = lRndvSs.ALLOW_MODIFY


            ' For the object with a state modification ability
            ' set the date of the last status change.
            If TypeOf aDomainObjectWithLifecycle.OriginalEntity Is IHasLastStatusChange Then

                Dim lEntityApprover = EntityApproverFactory.GetEntityApprover(DirectCast(aDomainObjectWithLifecycle.OriginalEntity, IEntity))
                If lEntityApprover IsNot Nothing Then
                    ' When sign-off is required, approvers are filled for the from and to pair and
                    ' the step is marked passed by the session user before the last status change
                    ' date is set.
                    If IsTransitionSignOffRequired(aDomainObjectWithLifecycle.Lifecycle, aToStatus) = True Then
                        lEntityApprover.FillApprovers(aFromStatus, aToStatus)
                        lEntityApprover.SetPassedProperty(Nothing, True, Session.User.Username)
                    End If

                    lEntityApprover.FillLastStatusChange()
                    ' In case the transition comes from active state evaluate Effective till 
                    If IsActiveState(aFromStatus) Then
                        lEntityApprover.FillEffectiveTill()
                    End If
                    lEntityApprover.Dispose()
                End If
            End If
        End Sub

        ''' <summary>
        ''' An empty action name is skipped silently, while a name that cannot be resolved throws
        ''' EventManagerException and stops the remaining actions.
        ''' </summary>
        Private Sub ExecuteTransitionAction(aActionName As String, aEvent As BusinessLayer.EF.EventManager.EventData,
                                            aDomainObject As DomainModel.DomainObjectWithLifecycle, aStatusTransition As Model.EF.RndvLcTr)

            If String.IsNullOrEmpty(aActionName) Then Exit Sub

            Dim lCustomFunction As ICustomAction(Of ICustomContext) = Session.CustomFunctionResolver.GetCustomFunction(Of ICustomAction(Of ICustomContext))(aActionName)

            If lCustomFunction Is Nothing Then Throw New EventManagerException($"Custom action with short description '{aActionName}' not found!")

            Dim lCustomizationObject As RnD.Model.Interfaces.ICustomizationObjectWithLifeCycle = CustomizationHelper.GetCustomizationObject(aDomainObject.OriginalEntity)
            Dim lCustomContext As RnD.Model.ICustomContext = Session.CustomizationObjectFactory.EventManagerAPI.GetCustomContext(lCustomizationObject, aEvent)
            ' The action sees the same from and to statuses a condition would, through the
            ' extended context.
            DirectCast(lCustomContext, Model.IExtendedCustomContext).SetTransitionStatus(aStatusTransition.SS_FROM, aStatusTransition.SS_TO)

            ' The scope wraps only the custom action and is disposed even when the action throws.
            Using lCustomCodeStopper = New CustomCodeStopwatchScope(Session, lCustomFunction)
                lCustomFunction.Execute(lCustomContext)
            End Using
        End Sub

        ''' <summary>
        ''' True when any cached transition from the given status belongs to the same lifecycle LC
        ''' and VERSION and has SIGNOFF_REQUIRED set to Yes; a missing lifecycle yields False.
        ''' </summary>
        Private Function IsTransitionSignOffRequired(aLifeCycle As RndvLc, aSsFrom As Decimal) As Boolean
            If aLifeCycle Is Nothing Then Return False
            Return Session.Cache.GetLCTransitionsFrom(aSsFrom, Session.Context).Any(Function(x) x.LC = aLifeCycle.LC AndAlso x.VERSION = aLifeCycle.VERSION AndAlso x.SIGNOFF_REQUIRED = NullableBool.Yes)
        End Function
        Private Function IsActiveState(aStatus As Decimal?) As Boolean
            ' A status that cannot be found counts as not active.
            Dim lStatus As RndvSs = Session.Context.RndvSs.Find(aStatus)
            If lStatus IsNot Nothing Then
                Return lStatus.ACTIVE = NullableBool.Yes
            End If
            Return False
        End Function

        ''' <summary>
        ''' Created on first use and reused for the lifetime of this manager, so every condition,
        ''' action and status change shares one helper bound to the same session.
        ''' </summary>
        Friend ReadOnly Property CustomizationHelper() As CustomizationHelper
            Get
                If mCustomizationHelper Is Nothing Then
                    mCustomizationHelper = New CustomizationHelper(Session)
                End If

                Return mCustomizationHelper
            End Get
        End Property

        Private WithEvents _mEntityApproverFactory As EntityApproverFactory
        ''' <summary>
        ''' Created lazily on first use with the manager's session and reused afterwards.
        ''' </summary>
        Private ReadOnly Property EntityApproverFactory As EntityApproverFactory
            Get
                If _mEntityApproverFactory Is Nothing Then _mEntityApproverFactory = New EntityApproverFactory(Session)
                Return _mEntityApproverFactory
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Event arguments for a status change that, besides the previous and current status held by
    ''' the base class, carry the domain object and the event that caused the change.
    ''' </summary>
    Public Class StatusChangedEventArgs
        Inherits EntityStatusChangedEventArgs

        Private ReadOnly mEvent As BusinessLayer.EF.EventManager.EventData

        Private ReadOnly mDomainObject As DomainModel.DomainObjectWithLifecycle

        Public Sub New(aDomainObject As DomainModel.DomainObjectWithLifecycle, aEvent As BusinessLayer.EF.EventManager.EventData, aPreviousStatus As Decimal, aCurrentStatus As Decimal)
            MyBase.New(aPreviousStatus, aCurrentStatus)
            mDomainObject = aDomainObject
            mEvent = aEvent
        End Sub

        ''' <summary>
        ''' Copies the previous and current status from existing arguments instead of taking them
        ''' separately.
        ''' </summary>
        Public Sub New(aDomainObject As DomainModel.DomainObjectWithLifecycle, aEvent As BusinessLayer.EF.EventManager.EventData,
                       aEventArgs As EntityStatusChangedEventArgs)
            MyBase.New(aEventArgs.PreviousStatus, aEventArgs.CurrentStatus)
            mDomainObject = aDomainObject
            mEvent = aEvent
        End Sub

        Public ReadOnly Property [Event] As BusinessLayer.EF.EventManager.EventData
            Get
                Return mEvent
            End Get
        End Property

        Public ReadOnly Property DomainObject As DomainModel.DomainObjectWithLifecycle
            Get
                Return mDomainObject
            End Get
        End Property

    End Class

End Namespace
