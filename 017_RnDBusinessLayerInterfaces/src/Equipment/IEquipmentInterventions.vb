Imports RnD.Common.Model

Namespace Equipment
    ''' <summary>
    ''' Interventions are addressed by the equipment Id and Version plus a String intervention id. A
    ''' Decimal id or a changed text form will not match.
    ''' </summary>
    Public Interface IEquipmentInterventions

        ''' <summary>
        ''' Gets list of intervention headers for specified equipment.
        ''' </summary>
        ''' <param name="aEquipmentId">Id of equipment</param>
        ''' <param name="aEquipmentVersion">Version of equipment</param>
        ''' <returns>List of header of interventions</returns>
        Function GetHeaders(aEquipmentId As Decimal, aEquipmentVersion As Decimal) As IEnumerable(Of InterventionDTO)


        ''' <summary>
        ''' Gets list of all intervention headers 
        ''' </summary>
        ''' <returns>List of header of interventions</returns>
        Function GetAllHeaders() As IEnumerable(Of InterventionDTO)

        ''' <summary>
        ''' Schedules an intervention
        ''' </summary>
        ''' <param name="aEquipmentId">Equipment id.</param>
        ''' <param name="aEquipmentVersion">Equipment version.</param>
        ''' <param name="aInterventionId">The intervention id.</param>
        Sub [Schedule](aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String)

        ''' <summary>
        ''' Schedules an intervention with a specified executionDate 
        ''' </summary>
        ''' <param name="aEquipmentId">Equipment id.</param>
        ''' <param name="aEquipmentVersion">Equipment version.</param>
        ''' <param name="aInterventionId">The intervention id.</param>
        ''' <param name="aExecutionDate">The execution date of the intervention.</param>
        Sub [Schedule](aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String, aExecutionDate As DateTimeOffset, aUpfrontPeriodStartDate As Nullable(Of DateTimeOffset), aGracePeriodEndDate As Nullable(Of DateTimeOffset))


        ''' <summary>
        ''' Schedules an Intervention's TimeOut
        ''' </summary>
        ''' <param name="aEquipmentId">Equipment id.</param>
        ''' <param name="aEquipmentVersion">Equipment version.</param>
        ''' <param name="aInterventionId">The intervention id.</param>
        Sub ScheduleInterventionTimeOut(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String)


        ''' <summary>
        ''' Deletes the schedule of an Intervention
        ''' </summary>
        ''' <param name="aEquipmentId">Equipment id.</param>
        ''' <param name="aEquipmentVersion">Equipment version.</param>
        ''' <param name="aInterventionId">The intervention id.</param>
        Sub DeleteSchedule(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String)

        ''' <summary>
        ''' Checks if the intervention was scheduled
        ''' </summary>
        ''' <param name="aEquipmentId">Equipment id.</param>
        ''' <param name="aEquipmentVersion">Equipment version.</param>
        ''' <param name="aInterventionId">The intervention id.</param>
        ''' <returns>true if an intervention was scheduled, false otherwise</returns>
        Function IsInterventionScheduled(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String) As Boolean

        ''' <summary>
        ''' Gets the data of the intervention related to a InterventionSample.
        ''' </summary>
        ''' <param name="aSampleId">The sample id part of the intervention execution record entry.</param>
        Function GetInterventionFromInterventionSample(aSampleId As Decimal) As InterventionDTO

        ''' <summary>
        ''' Creates the intervention
        ''' </summary>
        ''' <param name="aInterventionDto">The InterventionDto.</param>
        Sub CreateIntervention(aInterventionDto As InterventionDTO)

        ''' <summary>
        ''' Starts the intervention
        ''' </summary>
        Sub StartIntervention(aInterventionDto As InterventionDTO, Optional aIsManualStartIntervention As Boolean = False)

        ''' <summary>
        ''' Updates the intervention in DB.
        ''' </summary>
        ''' <param name="aIntervention">The intervention to update.</param>
        Sub UpdateIntervention(aIntervention As InterventionDTO)


        ''' <summary>
        ''' Takes the new and the old intervention sets together, like the other Update methods that
        ''' pair new and old data.
        ''' </summary>
        Sub UpdateInterventions(ByVal aNewInterventions As IEnumerable(Of InterventionDTO), ByVal aOldInterventions As IEnumerable(Of InterventionDTO))

        ''' <summary>
        ''' Validates the intervention in DB.
        ''' </summary>
        ''' <param name="aIntervention">The intervention to validate.</param>
        Sub ValidateIntervention(aIntervention As InterventionDTO)

        ''' <summary>
        ''' Invalidates the intervention in DB
        ''' </summary>
        ''' <param name="aIntervention">The intervention to invalidate</param>
        Sub InvalidateIntervention(ByVal aIntervention As InterventionDTO)

        ''' <summary>
        ''' Saves the Event "Intervention [InterventionID] UpfrontPeriodReached TimeOut Executed"
        ''' </summary>
        ''' <param name="aInterventionDto">The Intervention Dto which timeout is reached</param>
        Sub InsertEventForInterventionUpfrontPeriodReachedTimeOutExecuted(ByVal aInterventionDto As InterventionDTO)

        ''' <summary>
        ''' Saves the Event "Intervention [InterventionID] GracePeriodReached TimeOut Executed"
        ''' </summary>
        ''' <param name="aInterventionDto">The Intervention Dto which timeout is reached</param>
        Sub InsertEventForInterventionGracePeriodReachedTimeOutExecuted(ByVal aInterventionDto As InterventionDTO)

        ''' <summary>
        ''' Saves the Event "Intervention [InterventionID] TimeOut Executed"
        ''' </summary>
        ''' <param name="aInterventionDto">The Intervention Dto which timeout is reached</param>
        Sub InsertEventForInterventionTimeOutExecuted(ByVal aInterventionDto As InterventionDTO)

        ''' <summary>
        ''' Looks up units by custom function name. The name is a String, so its exact spelling and
        ''' case are what the implementation receives.
        ''' </summary>
        Function GetCustomFunctionUnits(aCustomFunctionName As String) As CustomFunctionUnitsDTO

    End Interface
End Namespace
