' Picks the object that will process an incoming event, based only on the event's type. Every
' handler it builds gets the factory's session and the same event, and the caller interacts with
' it only through IEventHandler.Process. Creation and deletion events that need no work go to
' NullEventHandler, which just logs. Several related types share one handler: the two
' result-update types go to MethodResultUpdatedEventHandler, and four types go to
' ForceRefreshEventHandler. Any type not listed falls back to DefaultEventHandler, which evaluates
' the lifecycle of the event's domain object.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.Common.Enums
Imports RnD.Model.EF
Namespace EventHandler
  ''' <summary>
  ''' Holds no state of its own beyond the inherited session, so one instance can create handlers
  ''' for any number of events.
  ''' </summary>
  Public Class EventHandlerFactory : Inherits SessionObject

#Region "Declaration"
    ''' <summary>The logger.</summary>
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(EventHandlerFactory))
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor for EventHandlerFactory.
    ''' </summary>
    ''' <param name="aSession">The session</param>
    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
      ' The stored session is handed on unchanged to every handler this factory creates.
      MyBase.New(aSession)
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Creates the event handler for the type of the given event.
    ''' </summary>
    ''' <param name="aEvent">Event to be handled.</param>
    ''' <returns>The event handler.</returns>
    Public Function Create(ByVal aEvent As EventData) As IEventHandler
      ' Checking the level first means the enum description lookup only happens when info logging
      ' is on.
      If sLogger.IsInfoEnabled() Then
        sLogger.InfoFormat("Creating event handler for event type: '{0}'.", EnumExtensions.GetDescription(aEvent.EventType))
      End If

      Dim lEventHandler As IEventHandler
      ' Select Case runs only the first matching branch, and each event type is listed once.
      ' Moving a type between branches changes which handler receives it.
      Select Case aEvent.EventType
        ' These thirteen types are skipped on purpose. WorksheetInfoCardCreated and the other info
        ' card creation types are not in this list and have handlers of their own further down.
        Case EventType.RequestCreated, EventType.SampleCreated, EventType.ParameterGroupCreated, EventType.ParameterCreated,
             EventType.MethodCreated, EventType.RequestDeleted, EventType.SampleDeleted, EventType.ParameterGroupDeleted,
             EventType.ParameterDeleted, EventType.MethodDeleted, EventType.WorksheetCreated, EventType.WorksheetDeleted,
             EventType.PlateCreated
          lEventHandler = New NullEventHandler(Session, aEvent)
        Case EventType.WorkflowStatusChanged
          lEventHandler = New WorkflowStatusChangedEventHandler(Session, aEvent)
        Case EventType.WorkflowInfoFieldUpdated
          lEventHandler = New WorkflowInfoFieldUpdatedEventHandler(Session, aEvent)
        Case EventType.WorksheetMethodAssigned
          lEventHandler = New WorksheetMethodAssignedEventHandler(Session, aEvent)
        ' Plain method result updates and worksheet method result updates share one handler, so
        ' that handler must accept both kinds of event.
        Case EventType.MethodResultUpdated, EventType.WorksheetMethodResultUpdated
          lEventHandler = New MethodResultUpdatedEventHandler(Session, aEvent)
        Case EventType.ParameterUpdated
          lEventHandler = New ParameterUpdatedEventHandler(Session, aEvent)
        Case EventType.ObjectStatusChanged
          lEventHandler = New ObjectStatusChangedEventHandler(Session, aEvent)
        Case EventType.GSMInitializeObject
          lEventHandler = New GSMInitializeObjectEventHandler(Session, aEvent)
        Case EventType.WorksheetCompleted
          lEventHandler = New WorksheetCompletedEventHandler(Session, aEvent)
        Case EventType.PlateCompleted
          lEventHandler = New PlateCompletedEventHandler(Session, aEvent)
        Case EventType.CustomEvent
          lEventHandler = New CustomEventHandler(Session, aEvent)
        Case EventType.EquipmentInterventionUpfrontPeriodReachedTimeOut
          lEventHandler = New EquipmentInterventionUpfrontPeriodReachedTimeOutEventHandler(Session, aEvent)
        Case EventType.EquipmentInterventionGracePeriodReachedTimeOut
          lEventHandler = New EquipmentInterventionGracePeriodReachedTimeOutEventHandler(Session, aEvent)
        Case EventType.EquipmentInterventionTimedOut
          lEventHandler = New EquipmentInterventionTimedOutEventHandler(Session, aEvent)
        Case EventType.DeleteSpecification
          lEventHandler = New DeleteSpecificationEventHandler(Session, aEvent)
        Case EventType.DeleteInfoCard
          lEventHandler = New DeleteInfoCardEventHandler(Session, aEvent)
        Case EventType.DeleteInfoCards
          lEventHandler = New DeleteInfoCardsEventHandler(Session, aEvent)
        Case EventType.DeleteInfoField
          lEventHandler = New DeleteInfoFieldEventHandler(Session, aEvent)
        Case EventType.SpecificationCopied
          lEventHandler = New SpecificationCopiedEventHandler(Session, aEvent)
        Case EventType.SpecificationInfoCardCopied
          lEventHandler = New SpecificationInfoCardCopiedEventHandler(Session, aEvent)
        ' Creating an info field, updating an object attribute or object group key, and an
        ' explicit ForceRefresh are all treated as the same refresh request.
        Case EventType.InfoFieldCreated, EventType.ObjectAttributeUpdated, EventType.ObjectGroupKeyUpdated, EventType.ForceRefresh
          lEventHandler = New ForceRefreshEventHandler(Session, aEvent)
        Case EventType.AssignObject
          lEventHandler = New AssignObjectEventHandler(Session, aEvent)
        Case EventType.FormulationBuilderAfterSave
          lEventHandler = New FormulationBuilderAfterSaveEventHandler(Session, aEvent)
        Case EventType.CompetenceUpdated
          lEventHandler = New CompetenceUpdatedEventHandler(Session, aEvent)
        Case EventType.ReplanTraining
          lEventHandler = New ReplantTrainingEventHandler(Session, aEvent)
        Case EventType.TrainingExpired
          lEventHandler = New TrainingExpiredEventHandler(Session, aEvent)
        Case EventType.DeleteSchedulerEvent
          lEventHandler = New DeleteSchedulerEventHandler(Session, aEvent)
        Case EventType.SpecificationFrameRefresh
          lEventHandler = New SpecificationFrameRefreshHandler(Session, aEvent)
        Case EventType.SpecificationCreateNewVersion
          lEventHandler = New SpecificationCreateNewVersionHandler(Session, aEvent)
        Case EventType.SampleInfoCardCreated
          lEventHandler = New SampleInfoCardCreatedEventHandler(Session, aEvent)
        Case EventType.RequestInfoCardCreated
          lEventHandler = New RequestInfoCardCreatedEventHandler(Session, aEvent)
        Case EventType.SpecificationInfoCardCreated
          lEventHandler = New SpecificationInfoCardCreatedEventHandler(Session, aEvent)
        Case EventType.WorksheetInfoCardCreated
          lEventHandler = New WorksheetInfoCardCreatedEventHandler(Session, aEvent)
        Case EventType.NonELRIVELMaterialDescTranslUpdated
          lEventHandler = New NonELRIVELMaterialDescTranslUpdatedEventHandler(Session, aEvent)
        ' A new EventType member with no Case here is not skipped. It gets a lifecycle evaluation
        ' through DefaultEventHandler.
        Case Else
          lEventHandler = New DefaultEventHandler(Session, aEvent)
      End Select
      ' Every branch, including Case Else, assigns a new instance, so the result is never Nothing.
      Return lEventHandler
    End Function
#End Region

  End Class
End Namespace
