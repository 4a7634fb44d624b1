' Handles the event raised when an equipment intervention reaches its grace period. The equipment
' is built from the event, and its full DTO is loaded through the business object factory. The
' intervention named by the "InterventionId" detail is raised to warning level 2 unless it is
' already at 2 or above. Whenever the intervention is found, its grace event id is cleared and
' saved, so the same grace event is not handled again. A missing id or intervention is only
' logged.
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.BusinessLayer.Interfaces.Model
Imports LorriVio.Logger
Imports RnD.EventManager.DomainModel.Interfaces

Namespace EventHandler
Public Class EquipmentInterventionGracePeriodReachedTimeOutEventHandler
    Inherits BusinessLayer.EF.Base.SessionObject
    Implements IEventHandler
    Private mEvent As EventData
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(EquipmentInterventionGracePeriodReachedTimeOutEventHandler))


    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection), aEvent As EventData)
        MyBase.New(aSession)
        mEvent = aEvent

        sLogger.Info("EquipmentInterventionGracePeriodReachedTimeOutEventHandler instance created.")
    End Sub

    Public Sub Process() Implements IEventHandler.Process

        sLogger.Info("EquipmentInterventionGracePeriodReachedTimeOutEventHandler: processing started.")

        ' The event must map to an Equipment domain object; its EQ and VERSION identify the
        ' equipment both in the logs and in the GetFull lookup.
        Dim equipmentObject As DomainModel.Equipment = New DomainObjectFactory(Session).Create(mEvent)
        Dim boFactory As BusinessLayer.EF.Factory.BusinessObjectFactory = New BusinessLayer.EF.Factory.BusinessObjectFactory(Session)
        Dim interventionBL As BusinessLayer.Interfaces.Equipment.IEquipmentInterventions = boFactory.EquipmentInterventions
        Dim equipmentBL As BusinessLayer.Interfaces.Equipment.IEquipment = boFactory.Equipment

        sLogger.DebugFormat("Preparing to handle grace period reached for intervention on equipment <[{0}, {1}]>.",
                            equipmentObject.Entity.EQ,
                            equipmentObject.Entity.VERSION)

        ' Checking Any first keeps First from throwing when the detail is absent; that case is
        ' logged as an error and nothing changes.
        If (mEvent.EventDetails.Any(Function(x) x.Key = "InterventionId")) Then
            Dim tempInterventionId As String = CStr(mEvent.EventDetails.First(Function(x) x.Key = "InterventionId").Value)
            sLogger.DebugFormat("Intervention ID <{0}> found for equipment <[{1}, {2}]>.",
                                tempInterventionId,
                                equipmentObject.Entity.EQ,
                                equipmentObject.Entity.VERSION)

            Dim equipment As EquipmentFullDTO = equipmentBL.GetFull(equipmentObject.Entity.EQ, equipmentObject.Entity.VERSION)

            If (equipment.Interventions.Any()) Then
                ' SingleOrDefault yields Nothing when no intervention has this id and throws if
                ' two share it.
                Dim intervention As BusinessLayer.Interfaces.InterventionDTO = equipment.Interventions.SingleOrDefault(Function(x) x.InterventionId = tempInterventionId)

                If (intervention IsNot Nothing) Then

                    ' Example: level 1 becomes 2 and goes through the full update; level 2 or 3
                    ' only has its grace event id cleared, so the level never goes down.
                    If (Not intervention.WarningLevel >= 2) Then
                        intervention.GraceEventId = Nothing 'do not handle the same event twice
                        intervention.WarningLevel = 2

                        interventionBL.UpdateIntervention(intervention)
                        ' The intervention changed above is the same object held in
                        ' equipment.Interventions, so the reevaluation sees its new level 2.
                        equipmentBL.ReevaluateEquipmentWarningLevel(equipment)
                        interventionBL.CreateIntervention(intervention)
                        interventionBL.InsertEventForInterventionGracePeriodReachedTimeOutExecuted(intervention)
                    Else
                        intervention.GraceEventId = Nothing
                        interventionBL.UpdateIntervention(intervention)
                        sLogger.Info("Intervention warning level is already higher or equal to 2.")
                    End If
                Else
                    sLogger.Info("Intervention not found on equipment")
                End If

            Else
                sLogger.Info("Equipment has no intervention")
            End If

        Else
            sLogger.ErrorFormat("There was no <{0}> specified in the event details for equipment <[{1}, {2}]>.",
                                "InterventionId",
                                equipmentObject.Entity.EQ,
                                equipmentObject.Entity.VERSION)
        End If

        sLogger.Info("EquipmentInterventionGracePeriodReachedTimeOutEventHandler: processing finished.")
    End Sub

End Class
End Namespace
