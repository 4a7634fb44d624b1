' Handles the timeout of an intervention's upfront period. It builds the domain equipment from the
' event and reads the InterventionId from the event details. It then loads the equipment's full
' data and finds that intervention in it. If the intervention's warning level is below 1, it
' raises the level to 1, saves the intervention, re-evaluates the equipment's warning level and
' records an event. Whenever the intervention is found, its UpfrontEventId is cleared and saved. A
' missing id, an equipment without interventions or an unmatched id is only logged.
Imports Rnd.EventManager.DomainModel.Interfaces
Imports Rnd.EventManager.EventHandler
Imports Rnd.BusinessLayer.EF.EventManager
Imports Rnd.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports Rnd.BusinessLayer.Interfaces.EventHandler
Imports Rnd.Model.EF
Imports Rnd.BusinessLayer.Interfaces.Equipment
Imports RnD.BusinessLayer.EF.Factory
Imports Rnd.EventManager.DomainModel

Namespace EventHandler

   Public Class EquipmentInterventionUpfrontPeriodReachedTimeOutEventHandler
      Inherits SessionObject
      Implements IEventHandler

      ''' <summary>
      ''' The event being handled, kept from construction for use in Process.
      ''' </summary>
      Private mEvent As EventData
      Private Shared ReadOnly sLogger As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(EquipmentInterventionUpfrontPeriodReachedTimeOutEventHandler))

      Public Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection), ByVal aEvent As EventData)
         MyBase.New(aSession)
         mEvent = aEvent
         sLogger.Info("EquipmentInterventionUpfrontPeriodReachedTimeOutEventHandler instance created.")
      End Sub

      Public Sub Process() Implements IEventHandler.Process
         sLogger.Info("EquipmentInterventionUpfrontPeriodReachedTimeOutEventHandler: processing started.")

         ' The equipment's Entity supplies the EQ and VERSION key used for logging and for loading
         ' the full equipment below.
         Dim domainEquipment As DomainModel.Equipment = New DomainObjectFactory(Session).Create(mEvent)

         Dim factory As BusinessObjectFactory = New BusinessObjectFactory(Session)
         Dim equipmentInterventions As IEquipmentInterventions = factory.EquipmentInterventions
         Dim bOequipment As RnD.BusinessLayer.Interfaces.Equipment.IEquipment = factory.Equipment

         sLogger.DebugFormat("Preparing to handle upfront period reached for intervention on equipment <[{0}, {1}]>.", domainEquipment.Entity.EQ, domainEquipment.Entity.VERSION)
         'Verify existence of the InterventionId
         If mEvent.EventDetails.Any(Function(x) x.Key = "InterventionId") Then

            ' First cannot fail here because Any has just found the key. If several details share
            ' the key, the first one wins.
            Dim InterventionId As String = mEvent.EventDetails.First(Function(x) x.Key = "InterventionId").Value
            sLogger.DebugFormat("Intervention ID <{0}> found for equipment <[{1}, {2}]>.", InterventionId, domainEquipment.Entity.EQ, domainEquipment.Entity.VERSION)

            Dim equipmentDTO As RnD.BusinessLayer.Interfaces.Model.EquipmentFullDTO = bOequipment.GetFull(domainEquipment.Entity.EQ, domainEquipment.Entity.VERSION)
            'Get the intervention having the InterventionId received in the event data
            If equipmentDTO.Interventions.Any Then
               ' SingleOrDefault gives Nothing when no intervention has this id and throws if more
               ' than one does.
               Dim intervention As InterventionDTO = equipmentDTO.Interventions.SingleOrDefault(Function(x) x.InterventionId = InterventionId)
               If Not intervention Is Nothing Then
                  ' Only a level of 0 or lower is raised. For example, level 0 becomes 1 and
                  ' triggers the re-evaluation and the event, while level 2 only has its
                  ' UpfrontEventId cleared.
                  If (intervention.WarningLevel < 1) Then

                     intervention.UpfrontEventId = Nothing
                     intervention.WarningLevel = 1
                     equipmentInterventions.UpdateIntervention(intervention)

                     ' The intervention is a reference-type element of equipmentDTO.Interventions,
                     ' so the DTO passed here already carries the new level of 1.
                     bOequipment.ReevaluateEquipmentWarningLevel(equipmentDTO)   'To recalculate equipment warning level
                     equipmentInterventions.CreateIntervention(intervention)

                     ' This event is recorded only on the path where the level was raised.
                     equipmentInterventions.InsertEventForInterventionUpfrontPeriodReachedTimeOutExecuted(intervention)

                  Else
                     ' The upfront reference is cleared and saved on this path as well, so both
                     ' found cases leave UpfrontEventId empty.
                     intervention.UpfrontEventId = Nothing
                     equipmentInterventions.UpdateIntervention(intervention)
                     sLogger.Info("Intervention warning level is already higher or equal to 1.")
                  End If
               Else
                  sLogger.Info("Intervention not found on equipment")
               End If
            Else
               sLogger.Info("Equipment has no intervention")
            End If
         Else
            ' A missing InterventionId is logged as an error and the handler returns normally,
            ' without throwing.
            sLogger.ErrorFormat("There was no <{0}> specified in the event details for equipment <[{1}, {2}]>.", "InterventionId", domainEquipment.Entity.EQ, domainEquipment.Entity.VERSION)
         End If

         sLogger.Info("EquipmentInterventionUpfrontPeriodReachedTimeOutEventHandler: processing finished.")
      End Sub

   End Class

End Namespace
