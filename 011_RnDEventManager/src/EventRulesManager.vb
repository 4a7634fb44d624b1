' Runs the configured event rules for an incoming event. ProcessEventRules skips
' consolidation-complete events and events whose entity does not support rules. It then takes the
' matching rules from the session cache in RULE_NR order. For each rule it runs the named custom
' condition and, only when that returns True, the named custom action. Both steps resolve the
' custom function by name, rebuild the domain entity from the event and wrap its customization
' object in a custom context. A name that resolves to nothing throws EventManagerException, which
' is not caught here, so later rules in the list do not run.
Imports RnD.API
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common
Imports RnD.Common.CustomFunctions
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.EventManager.DomainModel
Imports RnD.EventManager.LifecycleManagement
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.Interfaces
Imports LorriVio.Logger

Public Class EventRulesManager
    Inherits SessionObject
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType (EventRulesManager))

    Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Sub ProcessEventRules(aEventData As EventData)
        If aEventData.EventType <> EventType.ConsolidationComplete Then
            If HasEventRules(aEventData) Then
                Dim lvEventRules As List(Of RndvEvRules) = GetEventRules(aEventData)
                If lvEventRules.Count() > 0 Then
                    For Each lvEventRule As RndvEvRules In lvEventRules
                        ' A rule with an empty CONDITION never fires, even when AF names an
                        ' action, because EvaluateCondition returns False for it.
                        If EvaluateCondition(aEventData, lvEventRule.CONDITION) Then
                            ExecuteAction(aEventData, lvEventRule.AF)
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the factory yields an entity whose OriginalEntity implements
    ''' IEventRules. An EventManagerException from the factory is logged at debug level and counts
    ''' as no rules. Any other exception reaches the caller.
    ''' </summary>
    Private Function HasEventRules(aEventData As EventData) As Boolean
        Try
            Dim lvInternalEntity As DomainObjectWithLifecycle = New DomainObjectFactory(Session).Create(aEventData)
            If Not lvInternalEntity Is Nothing AndAlso TypeOf lvInternalEntity.OriginalEntity Is IEventRules Then
                Return True
            End If
        Catch ex2 As EventManagerException
            sLogger.Debug(ex2.Message)
            Return False
        End Try

        Return False
    End Function

    Private Function GetEventRules(aEventData As EventData) As List(Of RndvEvRules)

        Dim lvObjectTypeName As String = aEventData.ObjectType.GetDescription()
        Dim lvEventType As String = aEventData.EventType.GetDescription

        ' Each rule column acts as a wildcard when empty and otherwise must equal the event's
        ' value. The object id is compared as text and the event type by its description. For
        ' example, a rule with only OBJECT_SS = 3 set matches every event of this object type
        ' whose status is 3. Because OrElse short-circuits, ObjectId.Value is read only for rules
        ' that name a specific object.
        Dim lvResult = Session.Cache.
                                 GetEvRules(lvObjectTypeName, Session.Context).
                                 Where(Function(x) (x.OBJECT_ID Is Nothing OrElse x.OBJECT_ID = aEventData.ObjectId.Value.ToString) AndAlso
                                        (Not x.OBJECT_LC.HasValue OrElse x.OBJECT_LC.Equals(aEventData.ObjectLifeCycle)) AndAlso
                                        (Not x.OBJECT_LC_VERSION.HasValue OrElse x.OBJECT_LC_VERSION.Equals(aEventData.ObjectLifeCycleVersion)
                                        ) AndAlso
                                        (Not x.OBJECT_SS.HasValue OrElse x.OBJECT_SS.Equals(aEventData.ObjectStatus)
                                        ) AndAlso
                                        (x.EV_TP Is Nothing OrElse x.EV_TP = lvEventType)).
                                OrderBy(Function(x) x.RULE_NR).ToList
        Return lvResult
    End Function

    Private Function EvaluateCondition(aEvent As EventData, aConditionName As String) As Boolean

        ' A null or empty condition name counts as not met rather than as an error.
        If String.IsNullOrEmpty(aConditionName) Then
            Return False
        End If

        sLogger.Debug("Evaluating Event Rule condition...")
        Dim lvCondition As ICustomCondition(Of ICustomContext) = Session.CustomFunctionResolver.GetCustomFunction(Of ICustomCondition(Of ICustomContext))(aConditionName)
        Dim lvEventManagerAPI As IEventManagerAPI = Session.CustomizationObjectFactory.EventManagerAPI

        If lvCondition Is Nothing Then
            Throw New EventManagerException(String.Format("Custom condition with short description '{0}' not found!", aConditionName))
        End If

        ' The entity and context are built fresh on every call, so each rule's condition gets its
        ' own context.
        Dim lvInternalEntity As DomainObjectWithLifecycle = New DomainObjectFactory(Session).Create(aEvent)
        Dim lvLifecycleManager As LifecycleManager = New LifecycleManager(Session)
        Dim lvCustomizationObject As ICustomizationObjectWithLifeCycle = lvLifecycleManager.CustomizationHelper.GetCustomizationObject(lvInternalEntity.OriginalEntity)
        Dim lvCustomContext As ICustomContext = lvEventManagerAPI.GetCustomContext(lvCustomizationObject, aEvent)

        Dim lvResult As Boolean
        ' The scope wraps only the custom code, and Using disposes it even when Execute throws.
        Using New CustomCodeStopwatchScope(Session, lvCondition)
            lvResult = lvCondition.Execute(lvCustomContext)
        End Using

        sLogger.Debug(String.Format("Result of Event Rule condition is {0}", lvResult.ToString))
        Return lvResult
    End Function

    Private Sub ExecuteAction(aEvent As EventData, aActionName As String)
        ' An empty action name is skipped without error, unlike a name that cannot be resolved,
        ' which throws below.
        If Not String.IsNullOrEmpty(aActionName) Then
            sLogger.Debug("Execute Action...")

            Dim lvAction As ICustomAction(Of ICustomContext) = Session.CustomFunctionResolver.GetCustomFunction(Of ICustomAction(Of ICustomContext))(aActionName)

            If lvAction Is Nothing Then
                Throw New EventManagerException(String.Format("Custom action with short description '{0}' not found!", aActionName))
            End If

            Dim lvEventManagerAPI As IEventManagerAPI = Session.CustomizationObjectFactory.EventManagerAPI

            ' The context is prepared as in EvaluateCondition, from a newly built entity rather
            ' than the one the condition used.
            Dim lvInternalEntity As DomainObjectWithLifecycle = New DomainObjectFactory(Session).Create(aEvent)
            Dim lvLifecycleManager As LifecycleManager = New LifecycleManager(Session)
            Dim lvCustomizationObject As ICustomizationObjectWithLifeCycle = lvLifecycleManager.CustomizationHelper.GetCustomizationObject(lvInternalEntity.OriginalEntity)
            Dim lvCustomContext As ICustomContext = lvEventManagerAPI.GetCustomContext(lvCustomizationObject, aEvent)

            Using New CustomCodeStopwatchScope(Session, lvAction)
                lvAction.Execute(lvCustomContext)
            End Using
        End If
    End Sub
End Class
