' Reads and changes the access rights of one frame, identified by id, version and context, on top
' of the shared AccessRights base class. GetHeaders loads the frame's access-right rows and maps
' them to DTOs. Update first checks that the frame exists, then passes the new and old rights
' lists to the base class to apply.
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Sys
Imports RnD.BusinessLayer.EF.Lims
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common
Imports RnD.BusinessLayer.EF.Config
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Frame
Imports RnD.Model.EF.ExtensionMethods

Namespace Frame
   Public Class FrameAccessRights
      Inherits AccessRights
      Implements IFrameAccessRights

      Friend Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection))
         MyBase.New(aSession)
      End Sub

#Region "Sys"

#Region "getters"

      Friend Function GetHeaders(ByVal aId As Decimal?, ByVal aVersion As Decimal?, ByVal aContext As Decimal) As List(Of AccessRightDTO) Implements IFrameAccessRights.GetHeaders
         ' Rows whose UP value is negative are left out, so only rows with UP of zero or more are
         ' returned.
         Dim lAccessRights = (From lAr In Session.Context.RndvFrAc Where lAr.FR = aId AndAlso lAr.FR_VERSION = aVersion AndAlso lAr.CONTEXT = aContext AndAlso lAr.UP > -1 Select lAr).ToList
         Return MapEntitites(lAccessRights)
      End Function
#End Region

#Region "updaters"
      Friend Sub Update(ByVal aNewAccessRights As List(Of AccessRightDTO), ByVal aOldAccessRights As List(Of AccessRightDTO), ByVal aId As Decimal?, ByVal aVersion As Decimal?, ByVal aContext As Decimal)
         ' The frame must exist before its rights are changed. SetAccessRights works on this
         ' loaded entity, together with both rights lists.
         Dim lFrame = Session.Context.RndvFr.FindFast(Session.Context, aId, aVersion, aContext)

         If lFrame Is Nothing Then
            Throw New Common.Exceptions.BusinessException(String.Format(GetTranslatedException("SampleTypeAccessRights")))
         End If

         SetAccessRights(aNewAccessRights, aOldAccessRights, lFrame)
      End Sub
#End Region
#End Region

   End Class
End Namespace
