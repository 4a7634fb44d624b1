' Handles the event raised when an equipment intervention times out. It follows the grace-period
' handler, but uses warning level 3 and the intervention's EventId. The equipment comes from the
' event, and its full DTO is loaded through the business object factory. The intervention named by
' the "InterventionId" detail is raised to level 3 unless it is already at 3 or above. Either way
' its EventId is cleared and saved, so the event is not handled twice, while a missing id or
' intervention is only logged.
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.BusinessLayer.Interfaces.Model
Imports LorriVio.Logger
Imports RnD.EventManager.DomainModel.Interfaces

Namespace EventHandler
Public Class EquipmentInterventionTimedOutEventHandler
    Inherits BusinessLayer.EF.Base.SessionObject
    Implements IEventHandler
    Private mEvent As EventData
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(EquipmentInterventionTimedOutEventHandler))


    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection), aEvent As EventData)
        MyBase.New(aSession)
        mEvent = aEvent

        sLogger.Info("EquipmentInterventionTimedOutEventHandler instance created.")
    End Sub

    Public Sub Process() Implements IEventHandler.Process

        sLogger.Info("EquipmentInterventionTimedOutEventHandler: processing started.")

        ' The event has to map to an Equipment domain object, whose EQ and VERSION feed both the
        ' log messages and the GetFull call.
        Dim equipmentObject As DomainModel.Equipment = New DomainObjectFactory(Session).Create(mEvent)
        Dim boFactory As BusinessLayer.EF.Factory.BusinessObjectFactory = New BusinessLayer.EF.Factory.BusinessObjectFactory(Session)
        Dim interventionBL As BusinessLayer.Interfaces.Equipment.IEquipmentInterventions = boFactory.EquipmentInterventions
        Dim equipmentBL As BusinessLayer.Interfaces.Equipment.IEquipment = boFactory.Equipment

        sLogger.DebugFormat("Preparing to perform intervention on equipment <[{0}, {1}]>.",
                            equipmentObject.Entity.EQ,
                            equipmentObject.Entity.VERSION)

        ' Any guards the First call below; without the detail the handler logs an error and
        ' changes nothing.
        If (mEvent.EventDetails.Any(Function(x) x.Key = "InterventionId")) Then
            Dim tempInterventionId As String = CStr(mEvent.EventDetails.First(Function(x) x.Key = "InterventionId").Value)
            sLogger.DebugFormat("Intervention ID <{0}> found for equipment <[{1}, {2}]>.",
                                tempInterventionId,
                                equipmentObject.Entity.EQ,
                                equipmentObject.Entity.VERSION)

            Dim equipment As EquipmentFullDTO = equipmentBL.GetFull(equipmentObject.Entity.EQ, equipmentObject.Entity.VERSION)

            If (equipment.Interventions.Any()) Then
                ' Nothing when no intervention carries this id; two matches would make
                ' SingleOrDefault throw.
                Dim intervention As BusinessLayer.Interfaces.InterventionDTO = equipment.Interventions.SingleOrDefault(Function(x) x.InterventionId = tempInterventionId)

                If (intervention IsNot Nothing) Then

                    ' Example: an intervention at level 1 or 2 goes to 3 through the full update;
                    ' one at 3 or more keeps its level and only loses its EventId.
                    If (Not intervention.WarningLevel >= 3) Then
                        intervention.EventId = Nothing 'do not handle the same event twice
                        intervention.WarningLevel = 3

                        interventionBL.UpdateIntervention(intervention)
                        ' This runs after the update and reads the same intervention object from
                        ' equipment.Interventions, so the new level 3 is part of the reevaluation.
                        equipmentBL.ReevaluateEquipmentWarningLevel(equipment)
                        interventionBL.CreateIntervention(intervention)
                        interventionBL.InsertEventForInterventionTimeOutExecuted(intervention)
                    Else
                        intervention.EventId = Nothing
                        interventionBL.UpdateIntervention(intervention)
                        sLogger.Info("Intervention warning level is already higher or equal to 3.")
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

        sLogger.Info("EquipmentInterventionTimedOutEventHandler: processing finished.")
    End Sub

End Class
End Namespace
