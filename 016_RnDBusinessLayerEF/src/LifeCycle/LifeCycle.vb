' Loads and saves life cycle definitions by mapping between LifeCycleFullDTO and RndvLc rows in
' the session context. UpdateLifeCycle compares the new DTO with the old one. It writes the life
' cycle row only when fields differ, then passes the status, transition and type lists on for
' reconciliation, and refreshes translations last. A Version of 1 with Id 0 draws a fresh sequence
' id and marks the save as a new version. In that case every old child list is replaced by an
' empty one, so all children in the new DTO count as additions.
Imports RnD.BusinessLayer.Interfaces.LifeCycle
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Base

Namespace LifeCycle
	Partial Public Class LifeCycle
		Inherits BusinessObject
		Implements ILifeCycle

#Region "ILifeCycle Implementation"

		''' <summary>
		''' Returns Nothing when no active, modifiable row has this id; SingleOrDefault throws if
		''' several match, and aId.Value throws when aId is Nothing.
		''' </summary>
		Friend Function GetEditableVersion(aId As Decimal?) As LifeCycleFullDTO Implements ILifeCycle.GetEditableVersion
			Dim editableLifeCycle = Session.Context.RndvLc.SingleOrDefault(Function(x) x.LC = aId.Value AndAlso x.ALLOW_MODIFY = AllowModify.Yes AndAlso x.ACTIVE = NullableBool.True)

			If editableLifeCycle Is Nothing Then
				Return Nothing
			End If

			Dim lifeCycleDto As New LifeCycleFullDTO
			CustomMapper.Map(editableLifeCycle, lifeCycleDto)
			Return lifeCycleDto
		End Function

		Friend Sub UpdateLifeCycle(aNewLifeCycle As LifeCycleFullDTO, aOldLifeCycle As LifeCycleFullDTO) Implements ILifeCycle.UpdateLifeCycle
			Dim isNewLifeCycleVersion As Boolean = False
			Dim objectLogic = CompareObjectsUtils.GetObjectComparer(GetType(LifeCycleFullDTO))
			' If Version is a nullable type holding Nothing, this comparison also gives Nothing.
			Dim isVersionCandidate As Boolean? = aNewLifeCycle.Version = 1

			If isVersionCandidate Is Nothing OrElse isVersionCandidate Then
				' A sequence id is drawn only when Version equals 1 and Id is 0. For example, Id 0
				' and Version 1 gets a fresh id and isNewLifeCycleVersion becomes True.
				If aNewLifeCycle.Id = 0 AndAlso isVersionCandidate IsNot Nothing Then
					aNewLifeCycle.Id = SequenceGenerator.GetSequence(Of RndvLc)()
					isNewLifeCycleVersion = True
				End If
			End If

			Dim lifeCycleFields = objectLogic.Compare(aNewLifeCycle, aOldLifeCycle)
			If lifeCycleFields.Differences.Any() Then
				UpdateOrAddLifeCycleRecord(aNewLifeCycle, aOldLifeCycle)
			End If
			' Null lists become empty lists. For a new version the old lists are emptied so
			' nothing is matched against the previous id.
			UpdateLifeCycleStatuses(If(aNewLifeCycle.Statuses IsNot Nothing, aNewLifeCycle.Statuses.ToList, New List(Of LifeCycleStatusDTO)), If(aOldLifeCycle.Statuses IsNot Nothing AndAlso Not isNewLifeCycleVersion, aOldLifeCycle.Statuses.ToList, New List(Of LifeCycleStatusDTO)), aNewLifeCycle.Id, aNewLifeCycle.Version)
			UpdateLifeCycleStatusTransitions(If(aNewLifeCycle.StatusTransitions IsNot Nothing, aNewLifeCycle.StatusTransitions.ToList(), New List(Of StatusTransitionDTO)), If(aOldLifeCycle.StatusTransitions IsNot Nothing AndAlso Not isNewLifeCycleVersion, aOldLifeCycle.StatusTransitions.ToList, New List(Of StatusTransitionDTO)), aNewLifeCycle.Id, aNewLifeCycle.Version)
			UpdateLifeCycleTypes(If(aNewLifeCycle.LifeCycleTypes IsNot Nothing, aNewLifeCycle.LifeCycleTypes.ToList(), New List(Of LifeCycleTypeDTO)), If(aOldLifeCycle.LifeCycleTypes IsNot Nothing AndAlso Not isNewLifeCycleVersion, aOldLifeCycle.LifeCycleTypes.ToList, New List(Of LifeCycleTypeDTO)), aNewLifeCycle.Id, aNewLifeCycle.Version)

			If objectLogic.Compare(aNewLifeCycle.Translations, aOldLifeCycle.Translations).Differences.Any OrElse isNewLifeCycleVersion Then
				MultiLanguage.UpdateTranslations(aNewLifeCycle)
			End If
		End Sub

#End Region

		''' <summary>
		''' The row is looked up by the pair (Id, Version). If none exists and the id is unchanged,
		''' the save is a new version of the old row. If the id changed, the row is inserted with
		''' the old DTO as its audit baseline.
		''' </summary>
		Private Sub UpdateOrAddLifeCycleRecord(aNewLifeCycle As LifeCycleFullDTO, aOldLifeCycle As LifeCycleFullDTO)
			Dim existingLifeCycleDbo = Session.Context.RndvLc.FindFast(Session.Context, {aNewLifeCycle.Id, aNewLifeCycle.Version})

			If existingLifeCycleDbo Is Nothing Then
				If aNewLifeCycle.Id = aOldLifeCycle.Id Then
					InsertLifeCycle(aNewLifeCycle, aBaseEntityVersion:=aOldLifeCycle.Version)
				Else
					InsertLifeCycle(aNewLifeCycle, aOldLifeCycleDto:=aOldLifeCycle)
				End If
			Else
				' An existing row is tracked by the context, so mapping onto it is enough to
				' update it.
				existingLifeCycleDbo.WHAT = What.MODIFY.GetDescription
				CustomMapper.Map(aNewLifeCycle, existingLifeCycleDbo)
				'update object lifeCycle
			End If
		End Sub

		Private Sub InsertLifeCycle(aNewLifeCycleDto As LifeCycleFullDTO, Optional aBaseEntityVersion? As Decimal = Nothing, Optional aOldLifeCycleDto As LifeCycleFullDTO = Nothing)
			Dim newLifecycle As New RndvLc
			Dim existingLifeCycleDbo As New RndvLc

			CustomMapper.Map(aNewLifeCycleDto, newLifecycle)
			' Single throws unless exactly one status row matches; its ALLOW_MODIFY and ACTIVE
			' flags become the defaults for the new row.
			Dim defaultSs = (From lSs In Session.Context.RndvSs Where lSs.SS = 1000003D).Select(Function(lSs) lSs).Single
			Dim activeVersion = VersionValidator.GetActiveVersion(Of RndvLc)(newLifecycle.LC_LC, -1D)
			newLifecycle.LC_LC_VERSION = activeVersion
			' Copies the description of the referenced life cycle at its active version, or
			' Nothing if that row is absent.
			Dim lc_Desc = (From lLc In Session.Context.RndvLc Where lLc.LC = newLifecycle.LC_LC AndAlso lLc.VERSION = newLifecycle.LC_LC_VERSION).Select(Function(lLc) lLc.LC_DESC).FirstOrDefault()
			newLifecycle.ALLOW_MODIFY = defaultSs.ALLOW_MODIFY
			newLifecycle.ACTIVE = defaultSs.ACTIVE
			newLifecycle.SS = 1000003D
			newLifecycle.LC_LC_DESC = lc_Desc

			If aBaseEntityVersion IsNot Nothing Then
				newLifecycle.SetAuditWhatDescription(What.NewVersion.GetDescription, Session, Nothing,
													 New Dictionary(Of String, Object) From {
													   {WhatDescriptionProperties.BaseEntityVersion.GetDescription(), aBaseEntityVersion}
													 })
			End If

			If aOldLifeCycleDto Is Nothing Then
				newLifecycle.WHAT = What.INSERT.ToString()
			Else
				newLifecycle.WHAT = What.UPDATE.ToString()
				CustomMapper.Map(aOldLifeCycleDto, existingLifeCycleDbo)
				' SetAuditWhatDescription reads WHAT here, before it is overwritten with the
				' INSERT description below.
				newLifecycle.SetAuditWhatDescription(newLifecycle.WHAT, Session, existingLifeCycleDbo, Nothing)
			End If

			' Rejects a name that matches another life cycle case-insensitively, or a non-empty
			' short description that matches exactly. Because this check runs before AddFast, a
			' duplicate throws without adding the row.
			If (From lLc In Session.Context.RndvLc Where (lLc.NAME.ToLower = newLifecycle.NAME.ToLower OrElse (Not String.IsNullOrEmpty(newLifecycle.LC_DESC) AndAlso lLc.LC_DESC = newLifecycle.LC_DESC)) AndAlso lLc.LC <> newLifecycle.LC).Select(Function(lLc) lLc).Any() Then
				Throw New BusinessException(GetTranslatedException("SameObjectNameAndShortDesc"))
			End If
			Dim rndvObject = Session.Cache.GetRndvObjects(ObjectType.LifeCycle, Session.Context)
			' Falls back to True when the cached object configuration for life cycles is missing.
			newLifecycle.LOG_HS = If(rndvObject IsNot Nothing, rndvObject.LOG_HS, NullableBool.TRUE)
			newLifecycle.WHAT = What.INSERT.GetDescription
			Session.Context.RndvLc.AddFast(Session.Context, newLifecycle)
		End Sub

	End Class
End Namespace
