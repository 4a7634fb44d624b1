' Reacts to a workflow status change by closing the info card of the step just left and opening
' the card of the step now current. The previous status comes from the event's PreviousStatus
' detail, and the current one comes from the workflow entity. Each status is matched against the
' cards' step status. For each card found, its end or start timestamp is set in UTC, and its
' lifecycle is evaluated with a new WorkflowInfoCard event carrying WF, IC and ICNODE. The card
' being left is handled before the card being entered.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.CustomizationHelpers
Imports RnD.Common.Enums
Imports RnD.EventManager.LifecycleManagement
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.Model.BaseTypes
Imports RnD.EventManager.DomainModel

Namespace EventHandler
Public Class WorkflowStatusChangedEventHandler
    Inherits SessionObject
    Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler

    Private mEvent As RnD.BusinessLayer.EF.EventManager.EventData
    Private mCustomizationHelper As CustomizationHelper

    Private Shared ReadOnly sLogger As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(WorkflowStatusChangedEventHandler))


    Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), _
                    aEvent As RnD.BusinessLayer.EF.EventManager.EventData)
        MyBase.New(aSession)
        mEvent = aEvent
        sLogger.Info("WorkflowStatusChangedEventHandler instance created.")
    End Sub

    Public Overridable Sub Process() Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler.Process
        sLogger.Info("WorkflowStatusChangedEventHandler: processing started.")

        Dim aWorkflow As Workflow = New DomainObjectFactory(Session).Create(mEvent)

        Dim aWorkflowEntity As Model.IWorkflow = TryCast(CustomizationHelper.GetCustomizationObject(aWorkflow.OriginalEntity), Model.IWorkflow)

        Dim aLifecycleManager As New LifecycleManager(Session)

        ' Single throws if the details hold no PreviousStatus entry or more than one, so the event
        ' must carry exactly one.
        Dim aPreviousStepStatus As Decimal = Convert.ToDecimal(mEvent.EventDetails.Single(Function(m) m.Key.Equals("PreviousStatus")).Value, Globalization.CultureInfo.InvariantCulture)
        ' SingleOrDefault gives Nothing when no card has this step status and throws if two cards
        ' share it, so a previous status of 20 selects the one card whose StepStatus is 20.
        Dim aCIEntity As Model.IInfoCard = aWorkflowEntity.InfoCards.SingleOrDefault(Function(i) (i.StepStatus.HasValue AndAlso i.StepStatus.Value = aPreviousStepStatus))
        If aCIEntity IsNot Nothing Then
            ' sets specification card's end date
            aCIEntity.ExecutionEndDate = DateTimeOffset.UtcNow
            ' The domain-level card is matched to the entity by node number, because the lifecycle
            ' manager works on WorkflowInfoCard objects rather than on raw entities.
            Dim aCI As WorkflowInfoCard = aWorkflow.InfoCards.SingleOrDefault(Function(i) (i.Entity.ICNODE = aCIEntity.NodeNumber.Value))

            Dim aEventData As New RnD.BusinessLayer.EF.EventManager.EventData()
            ' prepares the event arguments containing the object identifiers.
            aEventData.SetObjectIds(New Dictionary(Of String, Object) From {{"WF", aCIEntity.ParentId.Value},
                                                                            {"IC", aCIEntity.ID.Value},
                                                                            {"ICNODE", aCIEntity.NodeNumber.Value}})
            aEventData.ObjectType = Common.Enums.ObjectType.WorkflowInfoCard

            aLifecycleManager.EvaluateLifecycle(aCI, aEventData)
        End If
        ' This status is read from the workflow entity, which already holds the new status, while
        ' the previous status exists only in the event details.
        Dim aCurrentStepStatus As Decimal = aWorkflowEntity.Status.Value
        Dim aCurrentCIEntity As Model.IInfoCard = aWorkflowEntity.InfoCards.SingleOrDefault(Function(i) (i.StepStatus.HasValue AndAlso i.StepStatus.Value = aCurrentStepStatus))
        If aCurrentCIEntity IsNot Nothing Then
            ' sets specification card's start date
            aCurrentCIEntity.ExecutionStartDate = DateTimeOffset.UtcNow
            Dim aCI As WorkflowInfoCard = aWorkflow.InfoCards.SingleOrDefault(Function(i) (i.Entity.ICNODE = aCurrentCIEntity.NodeNumber.Value))

            Dim aEventData As New RnD.BusinessLayer.EF.EventManager.EventData()
            ' prepares the event arguments containing the object identifiers.
            aEventData.SetObjectIds(New Dictionary(Of String, Object) From {{"WF", aCurrentCIEntity.ParentId.Value},
                                                                            {"IC", aCurrentCIEntity.ID.Value},
                                                                            {"ICNODE", aCurrentCIEntity.NodeNumber.Value}})
            aEventData.ObjectType = Common.Enums.ObjectType.WorkflowInfoCard

            aLifecycleManager.EvaluateLifecycle(aCI, aEventData)
        End If
    End Sub

    ''' <summary>
    ''' The helper is created on first access and then cached, so later calls in the same handler
    ''' reuse one helper bound to the session.
    ''' </summary>
    Private ReadOnly Property CustomizationHelper As CustomizationHelper
        Get
            If mCustomizationHelper Is Nothing Then
                mCustomizationHelper = New CustomizationHelper(Session)
            End If
            Return mCustomizationHelper
        End Get
    End Property

End Class
End Namespace
