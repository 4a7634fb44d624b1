Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.EventTemplate
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.AccessRight.AccessRightsManager
Imports RnD.BusinessLayer.EF.Factory

Namespace EventTemplate

	''' <summary>
	''' Business object for event template rows (RndvEt) together with their attributes, access
	''' rights and translations, all read and written through the session's context.
	''' </summary>
	Public Class EventTemplate
		Inherits BusinessObject
		Implements IEventTemplate

		Friend Sub New(aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

		''' <summary>
		''' Gets the full.
		''' </summary>
		''' ------------------------------------------------------------------------------------------
		''' <returns>EventTemplateFullDTO.</returns>
		''' -----------------------------------------------------------------------------------------
		Public Function GetFull(aEventTemplateId As Decimal, aEventTemplateVersion As Decimal) As EventTemplateFullDTO Implements IEventTemplate.GetFull
			' A duplicate ID and version pair throws. No match returns Nothing without loading
			' dependents.
			Dim eventTemplate = (From lEvt In Session.Context.RndvEt Where lEvt.ET = aEventTemplateId AndAlso lEvt.VERSION = aEventTemplateVersion).Select(CustomMapper.RndvEt_FullDto).SingleOrDefault
			If eventTemplate IsNot Nothing Then
				eventTemplate.Attributes = Attributes.GetHeaders(eventTemplate.ID, eventTemplate.ObjectVersion)
				eventTemplate.AccessRights = AccessRights.GetHeaders(aEventTemplateId, aEventTemplateVersion)
				eventTemplate.Translations = MultiLanguage.GetTranslations(eventTemplate)
				eventTemplate.LocalizableProperties = MultiLanguage.GetProperties(eventTemplate)
			End If
			Return eventTemplate
		End Function

		Private mEventTemplateAccessRights As EventTemplateAccessRights
		''' <summary>
		''' Created on first use and then reused, sharing this object's session.
		''' </summary>
		Private ReadOnly Property AccessRights As EventTemplateAccessRights
			Get
				If mEventTemplateAccessRights Is Nothing Then
					mEventTemplateAccessRights = New EventTemplateAccessRights(Session)
				End If
				Return mEventTemplateAccessRights
			End Get
		End Property

		Private mAttributes As EventTemplateAttributes
		Private ReadOnly Property Attributes As EventTemplateAttributes
			Get
				If mAttributes Is Nothing Then
					mAttributes = New EventTemplateAttributes(Session)
				End If
				Return mAttributes
			End Get
		End Property

		''' <summary>
		''' 	Creates the event template.
		''' </summary>
		''' <returns>EventTemplateDTO.</returns>
		Public Function CreateEventTemplate() As EventTemplateFullDTO Implements IEventTemplate.CreateEventTemplate

			Dim lNewEventTemplate As New EventTemplateFullDTO
			Dim lNewRndvEt As New RndvEt

			Dim lDef = (From x In Session.Context.RndvObjects Where x.OBJECT = ObjectType.EventTemplate Select x).FirstOrDefault
			' The initial status is the target of the transition from status 1000002 in the
			' default lifecycle. The new row takes that status's ACTIVE and ALLOW_MODIFY flags.
			Dim lSs = (From x In Session.Context.RndvLcTr Where (x.LC = lDef.DEF_LC AndAlso x.SS_FROM = 1000002D) Select x).FirstOrDefault
			Dim lFlags = (From x In Session.Context.RndvSs
			Where x.SS = lSs.SS_TO).FirstOrDefault

			' The lifecycle version comes from the active row of the default lifecycle.
			Dim lLifeCycle = (From x In Session.Context.RndvLc
			Where ((x.LC = lDef.DEF_LC) And (x.ACTIVE = NullableBool.True))).FirstOrDefault
			lNewRndvEt.ACTIVE = lFlags.ACTIVE
			lNewRndvEt.AR = RnD.Common.Enums.AccessRight.Write
			lNewRndvEt.ALLOW_MODIFY = lFlags.ALLOW_MODIFY
			lNewRndvEt.LC = lDef.DEF_LC
			lNewRndvEt.LC_VERSION = lLifeCycle.VERSION
			lNewRndvEt.LOG_HS = lDef.LOG_HS
			lNewRndvEt.SS = lSs.SS_TO
			lNewRndvEt.COLOR = "#ff8f50"
			lNewRndvEt.SCHEV_LC = Nothing
			lNewRndvEt.SCHEV_LC_VERSION = Nothing
			' Nothing is added to the context here; the entity only seeds the returned DTO.
			lNewRndvEt.ET = SequenceGenerator.GetSequence(Of RndvEt)()
			lNewRndvEt.VERSION = 1

			' We map lNewRndvEt to the lNewEventTemplate
			CustomMapper.Map(lNewRndvEt, lNewEventTemplate)

			Dim lAccessRightManager = New AccessRightsManager(Session)
			lNewEventTemplate.LifeCycleDescription = lLifeCycle.NAME
			lNewEventTemplate.AccessRights = lAccessRightManager.GetInitialAccessRights(ObjectType.EventTemplate)
			lNewEventTemplate.Attributes = New List(Of AttributeDTO)

			Return lNewEventTemplate
		End Function

		''' -----------------------------------------------------------------------------------------
		''' <summary>
		''' 	Creates the new version.
		''' </summary>
		''' <param name="aId">The event template id.</param>
		''' <param name="aVersion">The event template version.</param>
		''' <returns>EventTemplateDTO.</returns>
		''' ------------------------------------------------------------------------------------------

		Friend Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As EventTemplateFullDTO Implements IEventTemplate.CreateNewVersion
			' .Value throws when either argument is Nothing. A missing source version raises
			' GetEventTemplateFailed.
			Dim eventTemplate = GetFull(aId.Value, aVersion.Value)

			If eventTemplate Is Nothing Then
				Throw New BusinessException(String.Format(GetTranslatedException("GetEventTemplateFailed"))) ' no event template version
			End If

			' Reset EffectiveFrom and EffectiveTill to null for new version
			eventTemplate.EffectiveFrom = Nothing
			eventTemplate.EffectiveTill = Nothing

			' The source version is kept for the audit description of the new row.
			Dim baseVersion = eventTemplate.ObjectVersion

			' Update the version
			eventTemplate.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of RndvEt)(aId.Value)
			' And check to ensure that you have found a version greater than 1
			If eventTemplate.ObjectVersion < 2 Then
				Throw New BusinessException(String.Format(GetTranslatedException("GetEventTemplateFailed"))) 'wrong ID for this version row
			End If

			' The header must be added first, because the dependents below attach to the entity
			' found by ID and new version.
			InsertEventTemplate(eventTemplate, baseVersion)

			'***********************************************************************************************************
			' Perform insertion of the eventTemplate and its dependent objects.
			' The point is that the main objects have been loaded and one must proceed
			' to create a new version HEADER for it.
			'***********************************************************************************************************

			Dim lNewRndvEt As RndvEt = Session.Context.RndvEt.FindFast(Session.Context, eventTemplate.ID, eventTemplate.ObjectVersion)

			' ***************************************************************************************************
			' Insert the dependents.
			' *************************************************************************************************** 
			Attributes.Update(eventTemplate.Attributes.ToList, New List(Of AttributeDTO), lNewRndvEt)
			' An empty old list makes every access right of the source count as new, so all of
			' them are copied under the new version.
			AccessRights.Update(eventTemplate.AccessRights, New List(Of AccessRightDTO), eventTemplate.ID, eventTemplate.ObjectVersion)

			' Parent translations are copied only when the new version is more than one above the
			' source version. For example, source 2 with next version 5 copies them, but source 2
			' with next version 3 does not.
			If eventTemplate.ObjectVersion - aVersion > 1 Then
				AddTranslationsToStandardProperties(aId, aVersion, eventTemplate.ObjectVersion)
			End If

			Return eventTemplate
		End Function

		''' -----------------------------------------------------------------------------------------
		''' <summary>
		''' 	Gets the editable version.
		''' </summary>
		''' <param name="aId">The event template id.</param>
		''' <returns>EventTemplateDTO.</returns>
		''' ------------------------------------------------------------------------------------------
		Friend Function GetEditableVersion(aId As Decimal?) As EventTemplateFullDTO Implements IEventTemplate.GetEditableVersion

			' SingleOrDefault allows at most one active, modifiable version per ET: more than one
			' throws, and none returns Nothing. Only the header is mapped, without attributes,
			' access rights or translations.
			Dim lProductProfile = Session.Context.RndvEt.SingleOrDefault(Function(x) x.ET = aId.Value AndAlso x.ALLOW_MODIFY = AllowModify.Yes AndAlso x.ACTIVE = AllowModify.Yes)

			Dim lResult1 As EventTemplateFullDTO = Nothing

			If lProductProfile IsNot Nothing Then
				lResult1 = New EventTemplateFullDTO()
				' We map the entity to lResult1
				CustomMapper.Map(lProductProfile, lResult1)
			End If

			Return lResult1
		End Function

		''' <summary>
		''' 	Updates the specified new event template.
		''' </summary>
		''' <param name="aNewEventTemplate">The event template.</param>
		''' <param name="aOldEventTemplate">The old eventTemplate.</param>
		Friend Sub UpdateEventTemplate(aNewEventTemplate As EventTemplateFullDTO, aOldEventTemplate As EventTemplateFullDTO) Implements IEventTemplate.UpdateEventTemplate

			Dim lIsNewEventTemplate = False

			' Get a comparer
			Dim lCompare = CompareObjectsUtils.GetObjectComparer(GetType(EventTemplateFullDTO))

			' Only ID 0 with version 1 counts as new. A DTO from CreateEventTemplate already
			' carries a sequence ID, so it is not treated as new here.
			If aNewEventTemplate.ObjectVersion.Value = 1 AndAlso aNewEventTemplate.ID.Value = 0 Then
				' A new event template is to be inserted
				aNewEventTemplate.ID = SequenceGenerator.GetSequence(Of RndvEt)()
				' This makes the old attribute and access-right lists below empty, so every
				' dependent is inserted under the new ID.
				lIsNewEventTemplate = True
			Else
				' Ensure that the user has either write or control rights before proceeding
				Dim lExistingEventTemplate = (From lSt In Session.Context.RndvEt
											  Where lSt.ET = aOldEventTemplate.ID AndAlso lSt.VERSION = aOldEventTemplate.ObjectVersion).Select(Function(lNewSt) New HasComputedAllowModify() With {
											  .StatusAllowModify = lNewSt.ALLOW_MODIFY, .AccessRight = lNewSt.AR}).SingleOrDefault
				' If no row matches the old ID and version, this check is skipped and the save
				' continues, ending in an insert in UpdateOrAddEventTemplateRecord.
				If lExistingEventTemplate IsNot Nothing Then
					' On a row that does not allow modification, a user with Write access may
					' change translations and nothing else. Unchanged translations, or any other
					' access right, are rejected as read-only.
					If lExistingEventTemplate.AllowModify <> AllowModify.Yes Then
						If lExistingEventTemplate.AccessRight = RnD.Common.Enums.AccessRight.Write Then
							' Just update the translations
							If lCompare.Compare(aNewEventTemplate.Translations, aOldEventTemplate.Translations).Differences.Any Then
								MultiLanguage.UpdateTranslations(aNewEventTemplate)
							Else
								Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
							End If
						Else
							Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
						End If
						' Returning here skips the header, attribute and access-right updates
						' below.
						Return
					End If
				End If
			End If

			' Not read-only, we can proceed
			' Also get translations that may be updated
			If lCompare.Compare(aNewEventTemplate, aOldEventTemplate).Differences.Any Then
				UpdateOrAddEventTemplateRecord(aNewEventTemplate, aOldEventTemplate)
			End If

			Dim lNewProductProfile As RndvEt = Session.Context.RndvEt.FindFast(Session.Context, aNewEventTemplate.ID, aNewEventTemplate.ObjectVersion)

			' A list that is Nothing is treated as empty.
			Attributes.Update(If(aNewEventTemplate.Attributes Is Nothing, New List(Of AttributeDTO), aNewEventTemplate.Attributes.ToList),
				If(aOldEventTemplate.Attributes Is Nothing OrElse lIsNewEventTemplate, New List(Of AttributeDTO), aOldEventTemplate.Attributes.ToList), lNewProductProfile)
			AccessRights.Update(If(aNewEventTemplate.AccessRights Is Nothing, New List(Of AccessRightDTO), aNewEventTemplate.AccessRights),
				If(aOldEventTemplate.AccessRights Is Nothing OrElse lIsNewEventTemplate, New List(Of AccessRightDTO), aOldEventTemplate.AccessRights),
				aNewEventTemplate.ID, aNewEventTemplate.ObjectVersion)
			' Translations are always saved, even when the header is unchanged.
			MultiLanguage.UpdateTranslations(aNewEventTemplate)
		End Sub

		''' <summary>
		''' Updates or inserts a new EventTemplate.
		''' </summary>
		''' <param name="aNewEventTemplate">The NEW event template object.</param>
		''' <param name="aOldEventTemplate">The OLD event template object.</param>
		Private Sub UpdateOrAddEventTemplateRecord(aNewEventTemplate As EventTemplateFullDTO, aOldEventTemplate As EventTemplateFullDTO)

			Dim lRndvEt As RndvEt = Session.Context.RndvEt.FindFast(Session.Context, aNewEventTemplate.ID, aNewEventTemplate.ObjectVersion)

			' Does not exist
			If lRndvEt Is Nothing Then
				' First initialize the access rights
				aOldEventTemplate.AccessRights = New List(Of AccessRightDTO)()

				' A matching ID is logged as Created. A different ID is logged as Updated, with
				' the old DTO as the audit reference.
				If aNewEventTemplate.ID = aOldEventTemplate.ID Then
					' INSERT event template header row 
					InsertEventTemplate(aNewEventTemplate)
				Else
					' INSERT event template header row 
					InsertEventTemplate(aNewEventTemplate, Nothing, aOldEventTemplate)
				End If
			Else
				'Exists, so we must update the record (just copy)
				CustomMapper.Map(aNewEventTemplate, lRndvEt)
				' The tracked entity is overwritten from the DTO.
				lRndvEt.WHAT = What.Modified.ToString
			End If
		End Sub

		''' <summary>
		''' 	Inserts the event template.
		''' </summary>
		''' <param name="aNewEventTemplateDto">The DTO object to create.</param>
		''' <param name="aBaseEntityVersion">The base version.</param>
		''' <param name="aOldEventTemplateDto">The old DTO object to create.</param>
		Private Sub InsertEventTemplate(aNewEventTemplateDto As EventTemplateFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldEventTemplateDto As EventTemplateFullDTO = Nothing)

			Dim lNewRndvEt As New RndvEt
			Dim lOldRndvEt As New RndvEt

			CustomMapper.Map(aNewEventTemplateDto, lNewRndvEt)

			Using lSession = SessionFactoryLocator.Factory.Create(Session)
				' Before inserting, you should check for any other event template object with same short description(except same ET, as we have two versions in this case)
				If (From lEvt In lSession.Context.RndvEt Where lEvt.SHORT_DESC.ToLower = lNewRndvEt.SHORT_DESC.ToLower AndAlso lEvt.ET <> lNewRndvEt.ET Select lEvt).Any Then
					Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
				End If
			End Using

			' The inserted row always gets this status and its ALLOW_MODIFY and ACTIVE flags,
			' whatever the DTO held. Single throws if the status row is missing or duplicated.
			Dim lSs = (From x In Session.Context.RndvSs
						Where x.SS = RnD.Common.Constant.DBConstants.INITIAL_CONFIGURATIONAL_STATUS Select x).Single

			lNewRndvEt.ALLOW_MODIFY = lSs.ALLOW_MODIFY
			lNewRndvEt.ACTIVE = lSs.ACTIVE
			lNewRndvEt.SS = RnD.Common.Constant.DBConstants.INITIAL_CONFIGURATIONAL_STATUS
			lNewRndvEt.EV_IP_VERSION = -1
			lNewRndvEt.COLOR = aNewEventTemplateDto.Color

			' Only CreateNewVersion passes a base version, which the audit description records.
			If aBaseEntityVersion.HasValue Then
				Dim lDescriptionProperties As New Dictionary(Of String, Object)
				lDescriptionProperties.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription, aBaseEntityVersion)
				lNewRndvEt.SetAuditWhatDescription(What.CreatedNewVersion.GetDescription, Session, Nothing, lDescriptionProperties)
			End If

			If aOldEventTemplateDto Is Nothing Then
				lNewRndvEt.WHAT = What.Created.ToString
			Else
				lNewRndvEt.WHAT = What.Updated.ToString
				CustomMapper.Map(aOldEventTemplateDto, lOldRndvEt)
				lNewRndvEt.SetAuditWhatDescription(lNewRndvEt.WHAT, Session, lOldRndvEt, Nothing)
			End If

			Session.Context.RndvEt.AddFast(Session.Context, lNewRndvEt)

		End Sub

		''' <summary>
		''' Copies all translation from the parent object to the new version.
		''' </summary>
		''' <param name="aParentID"></param>
		''' <param name="aParentVersion"></param>
		''' <param name="aCurrentVersion"></param>
		Private Sub AddTranslationsToStandardProperties(ByVal aParentID As Decimal?, ByVal aParentVersion As Decimal?, ByVal aCurrentVersion As Decimal?)

			Dim lParentTranslations = (From x In Session.Context.RndvEtLang
									   Where x.ET = aParentID.Value AndAlso x.VERSION = aParentVersion.Value)

			For Each lParentTranslation In lParentTranslations
				' Per language, only SHORT_DESC and DESCRIPTION are copied; ET and LANG_ID are
				' kept and the version becomes the new one.
				Dim lNewTranslation As New RndvEtLang
				lNewTranslation.ET = lParentTranslation.ET
				lNewTranslation.VERSION = aCurrentVersion.Value
				lNewTranslation.LANG_ID = lParentTranslation.LANG_ID
				lNewTranslation.SHORT_DESC = lParentTranslation.SHORT_DESC
				lNewTranslation.DESCRIPTION = lParentTranslation.DESCRIPTION
				Session.Context.RndvEtLang.Add(lNewTranslation)
			Next

		End Sub
	End Class

End Namespace
