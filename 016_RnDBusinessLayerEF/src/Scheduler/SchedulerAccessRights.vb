' Reads and updates a scheduler's access rights through the inherited AccessRights helpers.
' GetHeaders filters the scheduler's access-right rows and maps them to DTOs. UpdateAccessRights
' compares the new and old DTO lists and, when a change is reported, loads the scheduler entity
' and passes both lists to SetAccessRights.
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Scheduler
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Scheduler
    Public Class SchedulerAccessRights
        Inherits AccessRights
        Implements ISchedulerAccessRights

        ''' <summary>
        ''' Friend limits construction to this assembly; the base class keeps the session whose
        ''' Context every query here uses.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function GetHeaders(ByVal aSchedulerId As Decimal?) As List(Of AccessRightDTO) Implements ISchedulerAccessRights.GetHeaders
            ' Keeps rows for this scheduler whose UP is above -1; ToList runs the query before
            ' mapping.
            Dim lSchedAccessRightsHeaders = (From lAr In Session.Context.RndvSchAc Where lAr.SCH = aSchedulerId AndAlso lAr.UP > -1 Select lAr).ToList()

            Return MapEntitites(lSchedAccessRightsHeaders)
        End Function

        Public Sub UpdateAccessRights(ByVal aNewScheduler As SchedulerFullDTO,
                                      ByVal aOldScheduler As SchedulerFullDTO) Implements ISchedulerAccessRights.UpdateAccessRights
            If CheckAndSetNestedProperty(aNewScheduler.AccessRights, aOldScheduler.AccessRights) Then
                ' When both lists are absent there is nothing to write, so no scheduler lookup
                ' happens.
                If aNewScheduler.AccessRights Is Nothing AndAlso aOldScheduler.AccessRights Is Nothing Then Return
                Update(aNewScheduler.AccessRights, aOldScheduler.AccessRights, aNewScheduler.ID)
            End If
        End Sub


        Private Sub Update(ByVal aNewAccessRightDtos As List(Of AccessRightDTO), ByVal aOldAccessRightDtos As List(Of AccessRightDTO), ByVal aSchedulerId As Decimal?)
            Dim lScheduler = Session.Context.RndvSch.FindFast(Session.Context, aSchedulerId)
            ' A missing scheduler raises a translated BusinessException before any rights change.
            If lScheduler Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SchedulerAccessRights"))
            End If

            SetAccessRights(aNewAccessRightDtos, aOldAccessRightDtos, lScheduler)
        End Sub

    End Class
End Namespace
