' Reads and updates the access rights of one info profile, picked by id and version, on top of the
' shared AccessRights base. GetHeaders selects the matching RndvIpAc rows and maps them through
' the base MapEntitites. Update first loads the profile and then hands both the new and old lists
' to the base SetAccessRights.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.InfoProfile
Namespace InfoProfile

  Public Class InfoProfileAccessRights
    Inherits AccessRight.AccessRights
    Implements IInfoProfileAccessRights

#Region "Constructors & Destructors"

    Friend Sub New(aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

#End Region

#Region "IInfoProfileAccessRights Members"

    Friend Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO) _
    Implements IInfoProfileAccessRights.GetHeaders
      ' Rows whose UP is -1 or lower are left out of the result.
      Dim lInfoProfiles = Session.Context.RndvIpAc.Where(Function(lAr) lAr.IP = aId AndAlso lAr.VERSION = aVersion AndAlso lAr.UP > -1).Select(Function(lAr) lAr).ToList()
      Return MapEntitites(lInfoProfiles)
    End Function

    Friend Sub Update(aNewAccessRights As List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO), aOldAccessRights As List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO), aId As Decimal?, aVersion As Decimal?) _
    Implements IInfoProfileAccessRights.Update
      Dim lInfoProfile = Session.Context.RndvIp.FindFast(Session.Context, aId, aVersion)
      ' Stops before any change when no profile matches the id and version, so SetAccessRights
      ' only ever gets a loaded entity.
      If lInfoProfile Is Nothing Then Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("InfoProfileAccessRights")))

      SetAccessRights(aNewAccessRights, aOldAccessRights, lInfoProfile)
    End Sub

#End Region
  End Class
End Namespace
