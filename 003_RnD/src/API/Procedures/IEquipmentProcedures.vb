Imports RnD.Model

Namespace API.Procedures
    ''' <summary>
    ''' Equipment is keyed by a Decimal id and version, and an intervention also by a String id. The
    ''' schedule, time-out, delete and is-scheduled members all take this three-part key, so pass
    ''' the same id, version and intervention id to each of them. CreateIntervention must run before
    ''' StartIntervention, because the start builds its justification comment from the intervention
    ''' sample that creation produces. The longer ScheduleInterventionExecution overload requires an
    ''' execution date, while its upfront start and grace end dates are nullable. The shorter
    ''' overload takes no dates at all.
    ''' </summary>
    Public Interface IEquipmentProcedures

        ''' <summary>
        ''' Get the equipment with the given id and version
        ''' </summary>
        ''' <param name="aEquipmentId">Equipment identifier</param>
        ''' <param name="aEquipmentVersion">Euipment version</param>
        ''' <returns>The equipment object</returns>
        Function GetEquipment(aEquipmentId As Decimal, aEquipmentVersion As Decimal) As IEquipment

        ''' <summary>
        ''' Get the equipment with the given short description
        ''' </summary>
        ''' <param name="aEquipmentShortDescription">Equipment short description</param>
        ''' <returns>The equipment object</returns>
        Function GetEquipment(aEquipmentShortDescription As String) As IEquipment

        ''' <summary>
        '''     Gets the eequipment(s) related to the given equipment type id
        ''' </summary>
        ''' <param name="aEquipmentTypeId">Equipment Type Id</param>
        ''' <returns>The list of equipments</returns>
        Function GetAssignedEquipments(aEquipmentTypeId As Decimal) As IEnumerable(Of IEquipment)

        ''' <summary>
        ''' Gets the intervention from the intervention sample
        ''' </summary>
        ''' <param name="aSampleId">The nterventin sample Id</param>
        ''' <returns>The intervention object</returns>
        Function GetInterventionFromInterventionSample(aSampleId As Decimal) As IEquipmentIntervention

        ''' <summary>
        ''' Procedure to reevaluate all the equipment calender events
        ''' </summary>
        ''' <param name="aEquipment"></param>
        Sub ReevaluateEquipment(aEquipment As IEquipment)

        ''' <summary>
        ''' Procedure to create an intervention.
        ''' This procedure does 3 things:
        ''' - Creates a sample of type intervention which is interpreted as an intervention
        ''' - Adds the related SpecificationId and Version 
        '''   so the user knows which specification to link the intervention sample to to be able to define it (add parameters and methods)
        ''' - Sets the status of the sample according to the status of the specificationy to which the sample must be assigned 
        ''' </summary>
        ''' <param name="aIntervention">The intervention object</param>
        Sub CreateIntervention(aIntervention As IEquipmentIntervention)

        ''' <summary>
        ''' Procedure to start an intervention.
        ''' This procedure does 4 things:
        ''' - Reanalyzes the equipment parameters
        ''' - Creates a justification comment based on the intervention sample (<see cref="CreateIntervention(IEquipmentIntervention)"/>
        ''' based on the intervention justification
        ''' - Changes the status of the related intervention sample to STARTED
        ''' - Changes the status of the related equipment to ONHOLD 
        ''' </summary>
        ''' <param name="aIntervention">The intervention object</param>
        Sub StartIntervention(aIntervention As IEquipmentIntervention)

        ''' <summary>
        ''' Schedules planning events to execute (change of status and evaluation of lifecycle) <see cref="EventType.Intervention_execution"/> and grace period execution <see cref="EventType.Equipment_Intervention_TimeOut"/> to close the equipment
        ''' </summary>
        ''' <param name="aEquipmentId">Equipment identifier</param>
        ''' <param name="aEquipmentVersion">Euipment version</param>
        ''' <param name="aInterventionId">The intervention Id</param>
        Sub ScheduleInterventionExecution(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String)

        ''' <summary>
        ''' Schedules planning events (with specific execution dates and period limits) to execute (change of status and evaluation of lifecycle) <see cref="EventType.Intervention_execution"/> and grace period execution <see cref="EventType.Equipment_Intervention_TimeOut"/> to close the equipment
        ''' </summary>
        ''' <param name="aEquipmentId">Equipment identifier</param>
        ''' <param name="aEquipmentVersion">Euipment version</param>
        ''' <param name="aInterventionId">The intervention Id</param>
        ''' <param name="aExecutionDate"></param>
        ''' <param name="aUpfrontPeriodStartDate"></param>
        ''' <param name="aGracePeriodEndDate"></param>
        Sub ScheduleInterventionExecution(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String, aExecutionDate As DateTimeOffset, aUpfrontPeriodStartDate? As DateTimeOffset, aGracePeriodEndDate? As DateTimeOffset)

        ''' <summary>
        ''' Schedules planning event to execute (change of status and evaluation of lifecycle) <see cref="EventType.Equipment_Intervention_TimeOut"/> to close the equipment
        ''' </summary>
        ''' <param name="aEquipmentId">Equipment identifier</param>
        ''' <param name="aEquipmentVersion">Euipment version</param>
        ''' <param name="aInterventionId">The intervention Id</param>
        Sub ScheduleInterventionTimeOutExecution(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String)

        ''' <summary>
        ''' Deletes the planning events related to the execution of an intervention
        ''' </summary>
        ''' <param name="aEquipmentId">Equipment identifier</param>
        ''' <param name="aEquipmentVersion">Euipment version</param>
        ''' <param name="aInterventionId">The intervention Id</param>
        Sub DeleteScheduledInterventionExecution(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String)

        ''' <summary>
        ''' Checks if the planning events of an intervention to execute (change of status and evaluation of lifecycle)  <see cref="EventType.Intervention_execution"/> have been scheduled
        ''' </summary>
        ''' <param name="aEquipmentId">Equipment identifier</param>
        ''' <param name="aEquipmentVersion">Euipment version</param>
        ''' <param name="aInterventionId">The intervention Id</param>
        ''' <returns>
        ''' True if the equipment plannning event has been schedules. False otherwise.
        ''' </returns>
        Function IsInterventionExecutionScheduled(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String) As Boolean

    End Interface
End Namespace
