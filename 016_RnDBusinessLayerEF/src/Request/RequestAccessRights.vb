' Reads and updates the access rights that belong to one request through the session's entity
' context. GetHeaders loads the request's rows and maps them to DTOs. UpdateAccessRights acts only
' when CheckAndSetNestedProperty returns True for the new and old lists; it then loads the request
' entity and passes both lists to the inherited SetAccessRights.
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports PostSharp.Patterns.Contracts
Imports PostSharp.Patterns.Diagnostics
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger

Namespace Request
	Public Class RequestAccessRights : Inherits AccessRights : Implements IRequestAccessRights

#Region "Constructor"

		Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

#End Region

#Region "Methods"

		Public Function GetHeaders(ByVal aRequestId As Decimal?) As List(Of AccessRightDTO) Implements IRequestAccessRights.GetHeaders
			' Rows are matched on RQ and fully loaded with ToList before the inherited
			' MapEntitites converts them.
			Dim lAccessRightsEntity = (From lAr In Session.Context.RndvRqAc Where lAr.RQ = aRequestId).ToList

			Return MapEntitites(lAccessRightsEntity)
		End Function

#Region "Update"

		Public Sub UpdateAccessRights(aNewRequest As RequestFullDTO, aOldRequest As RequestFullDTO) Implements IRequestAccessRights.UpdateAccessRights

			If CheckAndSetNestedProperty(aNewRequest.AccessRights, aOldRequest.AccessRights) Then
				' The update is skipped when both lists are Nothing, so Update never gets two null
				' lists.
				If Not aNewRequest.AccessRights Is Nothing OrElse Not aOldRequest.AccessRights Is Nothing Then
					Update(aNewRequest.AccessRights, aOldRequest.AccessRights, aNewRequest.ID)
				End If
			End If

		End Sub

		Private Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aRequestId As Decimal?)
			Dim requestEntity = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)

			' An unknown request ID raises a BusinessException before SetAccessRights runs, so no
			' rights are changed.
			If requestEntity Is Nothing Then
				Throw New BusinessException(GetTranslatedException("RequestAccessRights"))
			End If

			SetAccessRights(aNewAccessRightDtos, aOldAccessRightDtos, requestEntity)
		End Sub

#End Region

#End Region

	End Class

End Namespace
