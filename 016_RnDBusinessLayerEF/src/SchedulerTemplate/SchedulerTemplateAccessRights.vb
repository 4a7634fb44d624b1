' Reads and updates the access-right entries of a scheduler template, identified by id and
' version, through the session context passed to the AccessRights base class. Reads filter the
' template's access-right rows and map them to DTOs. Updates first confirm that the template
' exists, then pass the new and old lists to the base class.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace SchedulerTemplate
    Public Class SchedulerTemplateAccessRights
        Inherits AccessRight.AccessRights
        Implements RnD.BusinessLayer.Interfaces.ISchedulerTemplateAccessRights

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
        Friend Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) Implements RnD.BusinessLayer.Interfaces.ISchedulerTemplateAccessRights.GetHeaders
            ' Only rows for this exact id and version with UP above -1 are returned, so a row with
            ' UP 0 is kept and one with UP -1 is dropped.
            Dim lRndvSchtAcs As List(Of RndvSchtAc) = Session.Context.RndvSchtAc.Where(Function(lAr) lAr.SCHT = aId AndAlso lAr.VERSION = aVersion AndAlso lAr.UP > -1).Select(Function(lAr) lAr).ToList
            GetHeaders = MapEntitites(lRndvSchtAcs)
        End Function
        Friend Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aSchtId As Decimal?, aSchtVersion As Decimal?) Implements RnD.BusinessLayer.Interfaces.ISchedulerTemplateAccessRights.Update
            Dim lScht As RndvScht = Session.Context.RndvScht.FindFast(Session.Context, aSchtId, aSchtVersion)
            ' A missing template stops the update with a translated business error before any
            ' access right is written.
            If lScht Is Nothing Then Throw New BusinessException(GetTranslatedException("SchedulerTemplateAccessRights"))
            SetAccessRights(aNewAccessRights, aOldAccessRights, lScht)
        End Sub

    End Class
End Namespace
