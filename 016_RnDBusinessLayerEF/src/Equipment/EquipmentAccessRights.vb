' Reads and updates the access-right entries of one equipment version on top of the shared
' access-rights base, which holds the session. Reading filters the equipment access view by id and
' version. Updating first loads the equipment record, then passes it with the new and old lists to
' the inherited SetAccessRights.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Access
Imports RnD.BusinessLayer.Interfaces.Equipment
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Equipment
    Public Class EquipmentAccessRights
        Inherits AccessRight.AccessRights
        Implements IEquipmentAccessRights

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) Implements IEquipmentAccessRights.GetHeaders

            ' Only rows whose UP value is above -1 are returned.
            Dim lEquipmentAccesRights = (From lAr In Session.Context.RndvEqAc Where lAr.EQ = aId AndAlso lAr.VERSION = aVersion AndAlso lAr.UP > -1 Select lAr).ToList()
            Return MapEntitites(lEquipmentAccesRights)
        End Function

        Friend Function Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?, aVersion As Decimal?) As Boolean Implements IEquipmentAccessRights.Update

            ' The equipment must exist for this id and version before any rights are written.
            Dim lEquipment As RndvEq = Session.Context.RndvEq.FindFast(Session.Context, aId, aVersion)
            If lEquipment Is Nothing Then
                ' A missing record stops the update with a translated BusinessException, so
                ' nothing is changed.
                Throw New BusinessException(String.Format(GetTranslatedException("EquipmentAccessRights")))
            End If
            Return SetAccessRights(aNewAccessRights, aOldAccessRights, lEquipment)
        End Function

    End Class
End Namespace
