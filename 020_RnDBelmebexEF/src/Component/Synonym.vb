' Reads, creates and saves synonym records through the session's EF context. It lists headers,
' builds a blank synonym from the default status and lifecycle, and loads a full DTO with
' translations, localizable properties and regulations. UpdateSynonym is the entry point for
' saves: it compares the new DTO with the old one using CompareLogic and then handles only the
' parts that differ, through record insert or update, regulation sync in the lazily created
' SynonymRegulations helper, and translation updates. Every change is made on entities tracked by
' Session.Context, and this class never calls SaveChanges itself.
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.Interfaces.Belmebex.Component
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.History.Aspect
Imports RnD.Common.Trace.Aspect
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Component
	Public Class Synonym
		Inherits BusinessLayer.EF.Base.BusinessObject
		Implements ISynonym

#Region "Ctor(s)"
		Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection))
			MyBase.New(aSession)
		End Sub
#End Region

		''' <summary>
		''' Created on first use and then reused for the life of this instance, sharing the same
		''' Session.
		''' </summary>
		Private mSynonymRegulations As SynonymRegulations
		Private ReadOnly Property SynonymRegulations As SynonymRegulations
			Get
				If (mSynonymRegulations Is Nothing) Then
					mSynonymRegulations = New SynonymRegulations(Session)
				End If
				Return mSynonymRegulations
			End Get
		End Property

		<Trace("GetHeaders")>
		Public Function GetHeaders() As IQueryable(Of SynonymHeaderDTO) Implements ISynonym.GetHeaders
			' The result stays IQueryable, so callers can filter or page it before the query runs
			' against the database.
			Return Session.Context.RndvSyn.Select(BusinessLayer.EF.Common.CustomMapper.RndvSyn_Dto)
		End Function

		<Trace("UpdateSynonym")>
		Public Sub UpdateSynonym(ByVal aNewSynonym As SynonymFullDTO, ByVal aOldSynonym As SynonymFullDTO) Implements ISynonym.UpdateSynonym
			' One comparer, configured for SynonymFullDTO, serves the whole-DTO, regulation and
			' translation comparisons below.
			Dim lComparerDTO As CompareLogic = BusinessLayer.EF.Utilities.CompareObjectsUtils.GetObjectComparer(GetType(SynonymFullDTO))
			Dim lIsNewSynonym As Boolean = False

			' An ID of zero marks an unsaved synonym, and CreateSynonym sets SY to 0. A sequence
			' value is assigned first so that the insert and the related regulation and
			' translation updates all use the real key.
			If aNewSynonym.ID.Value = 0 Then
				aNewSynonym.ID = SequenceGenerator.GetSequence(Of RndvSyn)()
				lIsNewSynonym = True
			End If

			If lIsNewSynonym = False Then
				' A stored synonym that does not allow modification accepts only translation
				' edits. If the translations differ, they are saved, the row is stamped and the
				' method returns without looking at other fields. If they are equal, ReadOnlyItem
				' is thrown, even when other fields such as SHORT_DESC changed.
				Dim lExistentSynonym As RndvSyn = (From lSyn In Session.Context.RndvSyn Where lSyn.SY = aOldSynonym.ID).SingleOrDefault()
				If lExistentSynonym IsNot Nothing AndAlso lExistentSynonym.ALLOW_MODIFY <> AllowModify.Yes Then
					Dim lComparisonResult As ComparisonResult = lComparerDTO.Compare(aNewSynonym.Translations, aOldSynonym.Translations)
					If lComparisonResult.Differences.Any() = True Then
						MultiLanguage.UpdateTranslations(aNewSynonym)
						lExistentSynonym.TRANSFERRED = NullableBool.True
						lExistentSynonym.LAST_MODIFIED = Date.UtcNow
						Exit Sub
					Else
						Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
					End If
				End If
			End If
			Dim lComparisonResultDTO As ComparisonResult 'we check the new dto comparision as the view model is not always complete
			' The differences are passed on so that only the changed fields are applied to an
			' existing row.
			lComparisonResultDTO = lComparerDTO.Compare(aNewSynonym, aOldSynonym)
			If lComparisonResultDTO.Differences.Any() = True Then
				UpdateSynonymRecord(aNewSynonym, lComparisonResultDTO, aOldSynonym)
			End If

			' For a new synonym this branch always runs, and the old regulations are treated as
			' empty, so every regulation in the new DTO is written.
			Dim lComparisonResult2 = lComparerDTO.Compare(aNewSynonym.Regulations, aOldSynonym.Regulations)
			If lComparisonResult2.Differences.Any() = True OrElse lIsNewSynonym = True Then
				UpdateRelatedProperties(aNewSynonym, aOldSynonym, lIsNewSynonym)
				UpdateLastModifiedAndTransferred(aNewSynonym)
			End If

			' Translations follow the same rule: they are written when they differ or when the
			' synonym is new.
			Dim lComparisonResult1 = lComparerDTO.Compare(aNewSynonym.Translations, aOldSynonym.Translations)
			If lComparisonResult1.Differences.Any() = True OrElse lIsNewSynonym = True Then
				MultiLanguage.UpdateTranslations(aNewSynonym)
				UpdateLastModifiedAndTransferred(aNewSynonym)
			End If
		End Sub

		<Trace("CreateSynonym")>
		Public Function CreateSynonym() As SynonymFullDTO Implements ISynonym.CreateSynonym
			Dim lResultDto As New SynonymFullDTO
			Dim lNewSynonym As New RndvSyn

			' Defaults come from the object definition, the lifecycle transition that starts from
			' status 1000006, that status's flags, and the active lifecycle. The entity built here
			' is only mapped to a DTO and is not added to the context.
			Dim lSynonymDefinition = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = 80).FirstOrDefault()
			Dim lSynonymLifeCycle = Session.Context.RndvLcTr.Where(Function(lSs) lSs.LC = lSynonymDefinition.DEF_LC AndAlso lSs.SS_FROM = 1000006).FirstOrDefault()
			Dim lStatusDefault = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = lSynonymLifeCycle.SS_FROM).FirstOrDefault()
			Dim lActiveLifeCycle = Session.Context.RndvLc.Where(Function(lLifeCycle) lLifeCycle.LC = lSynonymDefinition.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True).FirstOrDefault()

			' SY 0 makes a later UpdateSynonym treat this synonym as new and give it a sequence
			' ID.
			lNewSynonym.SY = 0
			lNewSynonym.ACTIVE = lStatusDefault.ACTIVE
			lNewSynonym.ALLOW_MODIFY = lStatusDefault.ALLOW_MODIFY
			lNewSynonym.SS = lStatusDefault.SS
			lNewSynonym.LC = lSynonymDefinition.DEF_LC
			lNewSynonym.LC_VERSION = lActiveLifeCycle.VERSION
			lNewSynonym.LOG_HS = lSynonymDefinition.LOG_HS

			BusinessLayer.EF.Common.CustomMapper.Map(lNewSynonym, lResultDto)
			lResultDto.LifeCycleDescription = lActiveLifeCycle.DESCRIPTION

			Return lResultDto
		End Function

		<Trace("GetFull")>
		Public Function GetFull(ByVal id As Decimal) As SynonymFullDTO Implements ISynonym.GetFull
			' Returns Nothing when the id is not found.
			Dim lDbObject As RndvSyn = Session.Context.RndvSyn.FindFast(Session.Context, id)
			If lDbObject IsNot Nothing Then
				Dim lResult As New SynonymFullDTO
				BusinessLayer.EF.Common.CustomMapper.Map(lDbObject, lResult)
				lResult.Translations = MultiLanguage.GetTranslations(lResult)
				lResult.LocalizableProperties = MultiLanguage.GetProperties(lResult)
				lResult.Regulations = SynonymRegulations.GetRegulations(id)
				Return lResult
			Else
				Return Nothing
			End If
		End Function

		<Trace("UpdateLastModifiedAndTransferred")>
		Private Sub UpdateLastModifiedAndTransferred(ByVal aSynonym As SynonymFullDTO)
			Dim lDBObject As RndvSyn
			lDBObject = Session.Context.RndvSyn.FindFast(Session.Context, aSynonym.ID)
			If lDBObject IsNot Nothing Then 'existent
				lDBObject.TRANSFERRED = NullableBool.True
				lDBObject.LAST_MODIFIED = Date.UtcNow
			End If
		End Sub

		<Trace("UpdateRelatedProperties")>
		Private Sub UpdateRelatedProperties(aNewSynonym As SynonymFullDTO, aOldSynonym As SynonymFullDTO, Optional aCreateNewObj As Boolean = False)
			' Null regulation lists become empty lists. When creating, the old list is forced
			' empty so that each new regulation counts as added.
			UpdateRegulations(If(aNewSynonym.Regulations IsNot Nothing, aNewSynonym.Regulations.ToList(), New List(Of RegulationDTO)()),
							  If(aOldSynonym.Regulations IsNot Nothing AndAlso aCreateNewObj = False, aOldSynonym.Regulations.ToList(), New List(Of RegulationDTO)()),
							  aNewSynonym.ID)
		End Sub

		<Trace("UpdateRegulations")>
		Private Sub UpdateRegulations(aNewRegulations As List(Of RegulationDTO), aOldRegulations As List(Of RegulationDTO), aParentId As Decimal?)
			' If both lists compare equal, the helper is not called at all.
			Dim lComparerDTO As CompareLogic = BusinessLayer.EF.Utilities.CompareObjectsUtils.GetObjectComparer(CType(Nothing, Integer?))
			Dim lComparisonResult = lComparerDTO.Compare(aNewRegulations, aOldRegulations)
			If lComparisonResult.Differences.Any() = False Then
				Exit Sub
			End If
			SynonymRegulations.UpdateRegulations(aNewRegulations, aOldRegulations, aParentId)
		End Sub

		<Trace("UpdateSynonymRecord")>
		Private Sub UpdateSynonymRecord(aNewSynonym As SynonymFullDTO, aComparisonResult As ComparisonResult, aOldSynonym As SynonymFullDTO)
			' If no row exists for the new ID, the synonym is inserted. A zero old ID gives a
			' plain InsertUnverified insert; otherwise the old DTO goes along as the audit
			' reference. An existing row is updated in place.
			Dim lSynonym As RndvSyn = Session.Context.RndvSyn.FindFast(Session.Context, aNewSynonym.ID)
			If lSynonym Is Nothing Then
				If aOldSynonym.ID = 0 Then
					InsertSynonym(aNewSynonym)
				Else
					InsertSynonym(aNewSynonym, aOldSynonym)
				End If
			Else
				UpdateSynonym(lSynonym, aComparisonResult)
			End If
		End Sub

		<Trace("UpdateSynonym")>
		Private Sub UpdateSynonym(aSynonym As RndvSyn, aComparisonResult As ComparisonResult)
			'apply the updates to an object in order to make AutoMapper work (the new DTO might not contain the ALL the values)
			Dim lInitialSynonymDTO As New SynonymFullDTO
			' The entity is mapped to a DTO, SetObjectDifferenceOnly copies only the compared
			' differences onto it, and the DTO is mapped back. Fields that are missing from the
			' new DTO therefore keep their stored values.
			BusinessLayer.EF.Common.CustomMapper.Map(aSynonym, lInitialSynonymDTO)
			SetObjectDifferenceOnly(aComparisonResult, lInitialSynonymDTO)
			BusinessLayer.EF.Common.CustomMapper.Map(lInitialSynonymDTO, aSynonym)
			aSynonym.TRANSFERRED = NullableBool.True
			aSynonym.LAST_MODIFIED = Date.UtcNow
			' Every update through this path is marked UpdateUnverified, along with the
			' transferred flag and a UTC timestamp.
			aSynonym.WHAT = What.UpdateUnverified.ToString()
			Session.Context.Entry(aSynonym).CurrentValues.SetValues(aSynonym)
		End Sub

		Private Sub InsertSynonym(aNewSynonym As SynonymFullDTO, Optional aOldSynonym As SynonymFullDTO = Nothing)
			'first map common properties from DTO
			Dim lNewDbObj As New RndvSyn
			BusinessLayer.EF.Common.CustomMapper.Map(aNewSynonym, lNewDbObj)

			Dim lSynonymDefinition = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = 80).FirstOrDefault()
			Dim lSynonymLifeCycle = Session.Context.RndvLcTr.Where(Function(lSs) lSs.LC = lSynonymDefinition.DEF_LC AndAlso lSs.SS_FROM = 1000006).FirstOrDefault()
			Dim lStatusDefault = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = lSynonymLifeCycle.SS_FROM).FirstOrDefault()

			lNewDbObj.ALLOW_MODIFY = lStatusDefault.ALLOW_MODIFY
			lNewDbObj.ACTIVE = lStatusDefault.ACTIVE
			lNewDbObj.SS = lStatusDefault.SS

			' The lifecycle version is the active version for the LC mapped from the DTO, not a
			' value taken from the DTO.
			Dim lCurentVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lNewDbObj.LC, -1)
			lNewDbObj.LC_VERSION = lCurentVersion

			If aOldSynonym Is Nothing Then
				lNewDbObj.WHAT = What.InsertUnverified.ToString()
			Else
				'for UI, oldSynonyms become inactive => to be inserted earlier version
				Dim lInactiveSynonym As RndvSyn = New RndvSyn
				' The old DTO is mapped to a detached entity that is used only to build the audit
				' description, and it is never added to the context.
				BusinessLayer.EF.Common.CustomMapper.Map(aOldSynonym, lInactiveSynonym)

				lNewDbObj.WHAT = What.Verified.ToString()
				lNewDbObj.SetAuditWhatDescription(lNewDbObj.WHAT, Session, lInactiveSynonym)
			End If

			' Short descriptions must be unique regardless of case, excluding the row itself. For
			' example, inserting "Water" when another SY already has "WATER" throws, and because
			' the check runs before AddFast, nothing is added.
			If (From lSyn In Session.Context.RndvSyn Where lSyn.SHORT_DESC.ToLower = lNewDbObj.SHORT_DESC.ToLower AndAlso lSyn.SY <> lNewDbObj.SY).Any() Then
				Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
			End If

			lNewDbObj.LAST_MODIFIED = Date.UtcNow
			' LOG_HS is always set to False on insert, whereas CreateSynonym copies it from the
			' object definition.
			lNewDbObj.LOG_HS = NullableBool.False

			Session.Context.RndvSyn.AddFast(Session.Context, lNewDbObj)
		End Sub

	End Class
End Namespace
