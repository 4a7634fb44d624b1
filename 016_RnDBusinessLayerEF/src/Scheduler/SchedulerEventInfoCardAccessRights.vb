' Manages access rights of a scheduler event info card. Update checks the parent before passing
' the lists to the inherited SetAccessRights, and GetHeaders reads rights from both the database
' and the session's pending additions.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Scheduler
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF

Namespace Scheduler
Public Class SchedulerEventInfoCardAccessRights
	Inherits AccessRights
	Implements ISchedulerEventInfoCardAccessRights

	Friend Sub New(aSession As ISession(Of RnDConnection))
		MyBase.New(aSession)
	End Sub
	''' <summary>
	''' A missing old list is treated as empty before the lists go to SetAccessRights. A missing
	''' parent stops the update with a translated BusinessException.
	''' </summary>
	Public Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As RndvSpIc) Implements ISchedulerEventInfoCardAccessRights.Update
		If IsNothing(aParentEntity) Then
			Throw New BusinessException(String.Format(GetTranslatedException("InfoCardAccessRights"), aParentEntity?.DESCRIPTION))
		End If

		SetAccessRights(aNewAccessRightDtos, If(aOldAccessRightDtos, New List(Of AccessRightDTO)), aParentEntity)
	End Sub

	Public Function GetHeaders(ByVal aEventId As Decimal?, aInfoCardId As Decimal?, aInfoCardNode As Decimal?) As IEnumerable(Of AccessRightDTO) Implements ISchedulerEventInfoCardAccessRights.GetHeaders
		' This query returns only saved rows, and aEventId must have a value.
		Dim addedAcrs = Me.Session.Context.RndvSchEvIcAc.Where(Function(lAr) lAr.EV = aEventId.Value AndAlso lAr.IC = aInfoCardId AndAlso lAr.ICNODE = aInfoCardNode).ToList()

		' Rights added in this session but not yet saved are taken from the change tracker, so
		' callers also see pending rights.
		Dim added = (From obj In Me.Session.Context.ChangeTracker.Entries()
					 Where obj.State = EntityState.Added
					 Select obj.Entity).OfType(Of RndvSchEvIcAc).Where(Function(x) x.EV = aEventId.Value AndAlso aInfoCardId.Equals(x.IC) AndAlso aInfoCardNode.Equals(x.ICNODE)).ToList()

		addedAcrs.AddRange(added)

		Return MapEntitites(addedAcrs)

	End Function
End Class
End Namespace
