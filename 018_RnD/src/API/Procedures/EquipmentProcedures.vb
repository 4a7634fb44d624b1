' Exposes equipment and intervention operations by handing each call to the business object
' factory's equipment or intervention services and wrapping any returned DTO in a model object
' tied to this API. Reads come from the session cache or straight from the EF context, and the
' short-description and equipment-type lookups both end in the id-and-version GetEquipment.
' Mutating calls take the internal DTO out of the model object, let the business layer work on it,
' then write it back with UpdateCopy so the caller's object shows whatever the business layer
' changed. Scheduling calls pass straight through, keyed by equipment id, equipment version and
' intervention id.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Customizations.Interfaces
Imports RnD.ExtensionMethods
Imports RnD.Model
Imports RnD.Model.Enums

Namespace API.Procedures
    ''' <summary>
    ''' Class for procedures and internal things used by procedures
    ''' </summary>
    Friend Class EquipmentProcedures
        Inherits Procedure
        Implements IEquipmentProcedures

        Sub New(ByVal aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Function GetEquipment(ByVal aEquipmentId As Decimal, ByVal aEquipmentVersion As Decimal) As RnD.Model.IEquipment Implements IEquipmentProcedures.GetEquipment
            ' The full DTO comes from the session cache's GetOrAddEquipmentFullDTO rather than a
            ' direct context query, and the model is bound to this API.
            Dim lEquipment = New RnD.Model.Equipment(BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddEquipmentFullDTO(aEquipmentId, aEquipmentVersion, BusinessObjectFactory), Me.API)

            Return lEquipment
        End Function

        Public Function GetEquipment(ByVal aEquipmentShortDescription As String) As IEquipment Implements IEquipmentProcedures.GetEquipment
            ' The match on SHORT_DESC is exact, and only the first matching row's EQ and VERSION
            ' are used.
            Dim lEquipmentDTO As RnD.Model.EF.RndvEq = BusinessObjectFactory.GenericFactorySession.Context.RndvEq.FirstOrDefault(Function(x) x.SHORT_DESC = aEquipmentShortDescription)

            ' A missing description is an error here, while GetInterventionFromInterventionSample
            ' returns Nothing in the same case.
            If lEquipmentDTO Is Nothing Then
                Throw New BusinessException(String.Format("Equipment with ShortDescription: '{0}' was not found!", aEquipmentShortDescription))
            End If

            Return GetEquipment(lEquipmentDTO.EQ, lEquipmentDTO.VERSION)
        End Function

        Public Function GetAssignedEquipments(aEquipmentTypeId As Decimal) As IEnumerable(Of RnD.Model.IEquipment) Implements IEquipmentProcedures.GetAssignedEquipments
            Dim lEquipments As New List(Of IEquipment)
            ' Each link's ParentId and ParentVersion form the equipment key, so the result follows
            ' the order of the links; no links gives an empty list.
            Dim lAssignedEquipmentTypeLinkEquipments = BusinessObjectFactory.EquipmentTypeEquipments.GetAssignedEquipments(aEquipmentTypeId)
            For Each lAssignedEquipmentTypeLinkEquipment In lAssignedEquipmentTypeLinkEquipments
                Dim lEquipment = GetEquipment(lAssignedEquipmentTypeLinkEquipment.ParentId, lAssignedEquipmentTypeLinkEquipment.ParentVersion)
                lEquipments.Add(lEquipment)
            Next
            Return lEquipments
        End Function

        Public Function GetInterventionFromInterventionSample(aSampleId As Decimal) As RnD.Model.IEquipmentIntervention Implements IEquipmentProcedures.GetInterventionFromInterventionSample
            Dim lInterventionDTO = BusinessObjectFactory.EquipmentInterventions.GetInterventionFromInterventionSample(aSampleId)
            If lInterventionDTO Is Nothing Then
                Return Nothing
            End If
            Return New RnD.Model.EquipmentIntervention(lInterventionDTO, Me.API)
        End Function

        Public Sub ReevaluateEquipment(aEquipment As Model.IEquipment) Implements IEquipmentProcedures.ReevaluateEquipment
            ' This conversion from the interface fails at run time unless the argument is a
            ' Model.Equipment, which UpdateCopy needs at the end.
            Dim lEquipment As Model.Equipment = aEquipment
            Dim lDto = aEquipment.GetInternalDTO(Of BusinessLayer.Interfaces.Model.EquipmentFullDTO)()
            ' The initial DTO holds the state as first loaded, so UpdateInterventions gets both
            ' the current and the initial intervention lists.
            Dim lInitialDTO = aEquipment.GetInitialInternalDTO(Of BusinessLayer.Interfaces.Model.EquipmentFullDTO)()

            BusinessObjectFactory.EquipmentInterventions.UpdateInterventions(lDto.Interventions, lInitialDTO.Interventions)
            ' This runs after the intervention update, so it works on the DTO as that step left
            ' it.
            BusinessObjectFactory.Equipment.ReevaluateEquipmentWarningLevel(lDto)

            lEquipment.UpdateCopy(lDto)
        End Sub

        Public Sub CreateIntervention(aIntervention As IEquipmentIntervention) Implements IEquipmentProcedures.CreateIntervention
            ' As in ReevaluateEquipment, the argument must be the concrete model type, or the
            ' conversion throws.
            Dim lIntervention As Model.EquipmentIntervention = aIntervention
            Dim lDto = aIntervention.GetInternalDTO(Of BusinessLayer.Interfaces.InterventionDTO)()

            BusinessObjectFactory.EquipmentInterventions.CreateIntervention(lDto)

            ' The business layer may have filled in values on the DTO during creation, and this
            ' copies them back into the caller's model.
            lIntervention.UpdateCopy(lDto)
        End Sub

        Public Sub StartIntervention(aIntervention As IEquipmentIntervention) Implements IEquipmentProcedures.StartIntervention
            Dim lIntervention As Model.EquipmentIntervention = aIntervention
            Dim lDto = aIntervention.GetInternalDTO(Of BusinessLayer.Interfaces.InterventionDTO)()

            BusinessObjectFactory.EquipmentInterventions.StartIntervention(lDto)

            lIntervention.UpdateCopy(lDto)
        End Sub

        Public Sub ScheduleInterventionExecution(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String) Implements IEquipmentProcedures.ScheduleInterventionExecution
            BusinessObjectFactory.EquipmentInterventions.Schedule(aEquipmentId, aEquipmentVersion, aInterventionId)
        End Sub

        ''' <summary>
        ''' This overload adds an explicit execution date; the upfront-start and grace-end dates are
        ''' optional, and Nothing means no value was given.
        ''' </summary>
        Public Sub ScheduleInterventionExecution(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String, aExecutionDate As DateTimeOffset, aUpfrontPeriodStartDate As DateTimeOffset?, aGracePeriodEndDate As DateTimeOffset?) Implements IEquipmentProcedures.ScheduleInterventionExecution
            BusinessObjectFactory.EquipmentInterventions.Schedule(aEquipmentId, aEquipmentVersion, aInterventionId, aExecutionDate, aUpfrontPeriodStartDate, aGracePeriodEndDate)
        End Sub

        Public Sub ScheduleInterventionTimeOutExecution(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String) Implements IEquipmentProcedures.ScheduleInterventionTimeOutExecution
            BusinessObjectFactory.EquipmentInterventions.ScheduleInterventionTimeOut(aEquipmentId, aEquipmentVersion, aInterventionId)
        End Sub

        Public Sub DeleteScheduledInterventionExecution(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String) Implements IEquipmentProcedures.DeleteScheduledInterventionExecution
            BusinessObjectFactory.EquipmentInterventions.DeleteSchedule(aEquipmentId, aEquipmentVersion, aInterventionId)
        End Sub

        Public Function IsInterventionExecutionScheduled(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aInterventionId As String) As Boolean Implements IEquipmentProcedures.IsInterventionExecutionScheduled
            Return BusinessObjectFactory.EquipmentInterventions.IsInterventionScheduled(aEquipmentId, aEquipmentVersion, aInterventionId)
        End Function
    End Class
End Namespace
