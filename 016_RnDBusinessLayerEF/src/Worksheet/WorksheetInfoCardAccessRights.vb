' Manages the access rights of worksheet info cards. Updates hand the new and old DTO lists to the
' inherited SetAccessRights against a parent entity. Reads filter the RndvWsIcAc set by worksheet,
' info card and node, then map the rows to DTOs through the base class.
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Worksheet
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model
Imports RnD.Model.EF

Namespace Worksheet
Public Class WorksheetInfoCardAccessRights
    Inherits AccessRights
    Implements IWorksheetInfoCardAccessRights

    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Sub Update(ByVal aNewAccessRightDtos As List(Of AccessRightDTO), ByVal aOldAccessRightDtos As List(Of AccessRightDTO), ByVal aParentEntity As RndvWsIc) Implements IWorksheetInfoCardAccessRights.Update
        ' A missing parent entity stops the update with a translated business exception before any
        ' rights are touched.
        If aParentEntity Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("InfoCardAccessRights"), String.Empty))
        ' A null old list becomes an empty list, so SetAccessRights always gets a list to compare
        ' the new rights against.
        Call SetAccessRights(aNewAccessRightDtos, If(aOldAccessRightDtos, New List(Of AccessRightDTO)), aParentEntity)
    End Sub

    Public Function GetHeaders(ByVal aWorksheetId As Decimal?, ByVal aInfoCardId As Decimal?, ByVal aInfoCardNodeNumber As Decimal?) As IEnumerable(Of AccessRightDTO) Implements IWorksheetInfoCardAccessRights.GetHeaders
        ' ToList runs the query here, so the mapping below works on rows already loaded.
        Dim lAccessRights = (From lAr In Session.Context.RndvWsIcAc
                             Where lAr.WS = aWorksheetId AndAlso
                                   lAr.IC = aInfoCardId AndAlso
                                   lAr.ICNODE = aInfoCardNodeNumber).ToList()
        Return MapEntitites(lAccessRights)
    End Function
End Class
End Namespace
