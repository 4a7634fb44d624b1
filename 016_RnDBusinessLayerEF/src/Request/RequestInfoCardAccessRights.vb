Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common.Enums.Metadata
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Model.EF
Imports EU = RnD.Common.Enums.EnumExtensions

Namespace Request

	Public Class RequestInfoCardAccessRights
		Inherits AccessRights
		Implements IRequestInfoCardAccessRights

		Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

		''' <summary>
		''' Updates the old access right list in order to reflect the sahred information.
		''' </summary>
		Public Overloads Sub Update(ByVal aNewAccessRightDtos As List(Of AccessRightDTO),
		                            ByVal aOldAccessRightDtos As List(Of AccessRightDTO),
		                            ByVal aParentEntity As RndvRqIc) _
			Implements IRequestInfoCardAccessRights.Update

			' This only throws when aParentEntity is Nothing, so the description passed to the
			' message is always Nothing.
			If aParentEntity Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("InfoCardAccessRights"), aParentEntity?.DESCRIPTION))
			' A missing old list is replaced by an empty one, so SetAccessRights never receives
			' Nothing for the previous rights.
			SetAccessRights(aNewAccessRightDtos, If(aOldAccessRightDtos, New List(Of AccessRightDTO)()), aParentEntity)
		End Sub
		''' <summary>
		''' Retrieves the access rights of an info card of a request.
		''' </summary>
		''' <param name="aInfoCardNodeNumber">Can be the SPR of document or the id of propertySection</param>
		Public Overloads Function GetHeaders(ByVal aRequestId As Decimal?,
		                                     ByVal aInfoCardId As Decimal?,
		                                     ByVal aInfoCardNodeNumber As Decimal?) As IEnumerable(Of AccessRightDTO) _
		Implements IRequestInfoCardAccessRights.GetHeaders

			' A row is returned only when request, info card and card node all match. ToList runs
			' the query once before mapping.
			Dim lEntities As List(Of RndvRqIcAc) = (From lAr In Session.Context.RndvRqIcAc
			                                        Where lAr.RQ = aRequestId AndAlso
			                                              lAr.IC = aInfoCardId AndAlso
			                                              lAr.ICNODE = aInfoCardNodeNumber
			                                        Select lAr).ToList()
			Return MapEntitites(lEntities)
		End Function

	End Class

End Namespace
