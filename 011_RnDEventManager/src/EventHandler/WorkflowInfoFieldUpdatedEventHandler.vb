' Reacts to an update of a specification info field by re-evaluating the lifecycle of the
' specification that owns it, reached through the field's info card. It does not forward the
' incoming event. Instead it builds a fresh EventData that identifies the specification by SP and
' SP_VERSION and is typed as a Specification, so the lifecycle manager handles it as a
' specification-level event.
Imports RnD.BusinessLayer.EF.CustomizationHelpers
Imports RnD.BusinessLayer.EF.EventManager.EventData
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Model
Imports RnD.EventManager.DomainModel

Namespace EventHandler
Public Class WorkflowInfoFieldUpdatedEventHandler
    Inherits SessionObject
    Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler

    Private mEvent As RnD.BusinessLayer.EF.EventManager.EventData
    Private mCustomizationHelper As CustomizationHelper

    Private Shared ReadOnly sLogger As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(WorkflowInfoFieldUpdatedEventHandler))

    Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), _
                                aEvent As RnD.BusinessLayer.EF.EventManager.EventData)

        MyBase.New(aSession)
        mEvent = aEvent
        sLogger.Info("WorkflowInfoFieldUpdatedEventHandler instance created.")
    End Sub

    Public Overridable Sub Process() Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler.Process
        sLogger.Info("WorkflowInfoFieldUpdatedEventHandler: processing started.")

        ' The owning specification is reached through the field's info card, so the field and its
        ' card must both resolve for this chain to work.
        Dim aInfoField As SpecificationInfoField = New DomainObjectFactory(Session).Create(mEvent)
        Dim aSpecification As Specification = aInfoField.InfoCard.Specification

        Dim aLifecycleManager As New LifecycleManagement.LifecycleManager(Session)

        Dim aEventData As New RnD.BusinessLayer.EF.EventManager.EventData()
        ' prepares the event arguments containing the object identifiers.
        aEventData.SetObjectIds(New Dictionary(Of String, Object) From {{"SP", aSpecification.Entity.SP},
                                                                        {"SP_VERSION", aSpecification.Entity.SP_VERSION}})
        ' The version sent is that of the specification the field belongs to.
        aEventData.ObjectType = Common.Enums.ObjectType.Specification

        ' Only the specification identifiers in the new event reach this evaluation, and details
        ' of the original field event are not passed on.
        aLifecycleManager.EvaluateLifecycle(aSpecification, aEventData)

    End Sub

End Class
End Namespace
