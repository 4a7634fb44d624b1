' Reads, creates, versions and updates scheduler template records (RndvScht) and their attributes,
' access rights, event templates and translations through one shared Session context. GetFull
' builds the complete DTO that CreateNewVersion copies into a new version, and
' UpdateSchedulerTemplate compares a new DTO against an old one to decide between inserting a
' header row, patching the stored row, or saving only translations. Both write paths go through
' InsertSchedulerTemplate or UpdateSchedulerTemplateRecord before the child collections are
' updated, because the children are keyed by the header's ID and ObjectVersion. The helper objects
' for children are created lazily and reused for the lifetime of this instance.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.SchedulerTemplate
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF.ExtensionMethods

Namespace SchedulerTemplate
    ''' <summary>
    ''' Business object for scheduler templates; every query and write goes through the Session
    ''' handed to the constructor, and the child helpers below share that same Session.
    ''' </summary>
    Public Class SchedulerTemplate
        Inherits BusinessObject
        Implements ISchedulerTemplate
#Region " Constructors "

        ''' <summary>
        ''' constructor for internal creation
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region " Public methods "

        ''' <summary>
        ''' Gets one specific version of the SchedulerTemplate equipped with all data
        ''' </summary>
        ''' <param name="aSchedulerTemplateId">SchedulerTemplate ID</param>
        ''' <param name="aSchedulerTemplateVersion">SchedulerTemplate Version</param>
        ''' <returns>filled SchedulerTemplate full DTO</returns>
        Public Function GetFull(aSchedulerTemplateId As Decimal, aSchedulerTemplateVersion As Decimal) As SchedulerTemplateFullDTO Implements ISchedulerTemplate.GetFull
            ' SingleOrDefault yields Nothing when no row matches this ID and version, and throws
            ' if the pair matches more than one row.
            Dim lSchedulerTemplate = (From lScht In Session.Context.RndvScht
                                      Where lScht.SCHT = aSchedulerTemplateId AndAlso
                                            lScht.VERSION = aSchedulerTemplateVersion).
                                      Select(CustomMapper.RndvScht_Dto).SingleOrDefault
            ' When no row is found, the method returns Nothing without loading any child data.
            If (lSchedulerTemplate IsNot Nothing) Then
                lSchedulerTemplate.Attributes = Attributes.GetHeaders(aSchedulerTemplateId, aSchedulerTemplateVersion)
                ' Access rights are left empty here; CreateNewVersion replaces them with the
                ' stored headers, so callers of GetFull alone never receive access rights.
                lSchedulerTemplate.AccessRights = New List(Of AccessRightDTO)
                lSchedulerTemplate.EventTemplates = EventTemplates.GetFullRelations(aSchedulerTemplateId, aSchedulerTemplateVersion)
                ' Translations are read after the header is mapped because MultiLanguage receives
                ' the filled DTO rather than the IDs.
                lSchedulerTemplate.Translations = MultiLanguage.GetTranslations(lSchedulerTemplate)

                'Get all available properties for multi language
                lSchedulerTemplate.LocalizableProperties = MultiLanguage.GetProperties(lSchedulerTemplate)
            End If
            Return lSchedulerTemplate
        End Function
        ''' <summary>
        ''' Copies an existing version into a new version number and returns the DTO of the new
        ''' version; aId and aVersion must both have values or .Value throws.
        ''' </summary>
        Friend Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As SchedulerTemplateFullDTO Implements ISchedulerTemplate.CreateNewVersion
            ' The full DTO, including attributes and event templates, becomes the source for every
            ' child row of the new version.
            Dim lSchedulerTemplate = GetFull(aId.Value, aVersion.Value)
            If (lSchedulerTemplate Is Nothing) Then
                Throw New Exception(GetTranslatedException("GetSchedulerTemplate"))
            End If

            'Header
            lSchedulerTemplate.AccessRights = AccessRights.GetHeaders(aId.Value, aVersion.Value)
            ' Effective dates are cleared so the new version does not inherit the validity period
            ' of the version it was copied from.
            lSchedulerTemplate.EffectiveFrom = Nothing
            lSchedulerTemplate.EffectiveTill = Nothing

            ' The source version is kept so InsertSchedulerTemplate can record it as the base
            ' version in the audit description.
            Dim lOldVersion = lSchedulerTemplate.ObjectVersion
            lSchedulerTemplate.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of Global.RnD.Model.EF.RndvScht)(aId.Value)
            ' A next version below 2 is rejected, so a template can only be versioned when at
            ' least version 1 already exists.
            If lSchedulerTemplate.ObjectVersion < 2 Then
                Throw New Exception(GetTranslatedException("GetMaxVersionSchedulerTemplate"))
            End If
            'Insert initial SchedulerTemplate
            InsertSchedulerTemplate(lSchedulerTemplate, lOldVersion)
            ' The row just inserted is fetched so Attributes.Update can attach attributes to that
            ' entity for the new version.
            Dim lNewDBSchedulerTemplate = Session.Context.RndvScht.FindFast(Session.Context, lSchedulerTemplate.ID, lSchedulerTemplate.ObjectVersion)
            ' Passing empty old lists makes each update treat every copied attribute, access right
            ' and event template as new for this version.
            Attributes.Update(lSchedulerTemplate.Attributes.ToList, New List(Of AttributeDTO), lNewDBSchedulerTemplate)
            AccessRights.Update(lSchedulerTemplate.AccessRights, New List(Of AccessRightDTO), lSchedulerTemplate.ID, lSchedulerTemplate.ObjectVersion)
            EventTemplates.Update(lSchedulerTemplate.EventTemplates.ToList, New List(Of SchedulerTemplateEventTemplateFullDTO), lSchedulerTemplate.ID, lSchedulerTemplate.ObjectVersion)
            ' Standard-property translations are copied only when the new version skips numbers,
            ' e.g. from version 3 to version 5 (5 - 3 = 2 > 1) they are copied, but from 3 to 4
            ' they are not.
            If (lSchedulerTemplate.ObjectVersion - aVersion > 1) Then
                AddTranslationsToStandardProperties(aId, aVersion, lSchedulerTemplate.ObjectVersion)
            End If
            Return lSchedulerTemplate
        End Function
#End Region

        ''' <summary>
        ''' Gets the editable (draft) version of the given SchedulerTemplate if exists
        ''' </summary>
        ''' <param name="aId">SchedulerTemplate ID</param>
        ''' <returns>filled SchedulerTemplate full DTO if exists or Nothing</returns>
        Friend Function GetEditableVersion(aId As Decimal?) As SchedulerTemplateFullDTO Implements ISchedulerTemplate.GetEditableVersion
            ' Finds the single row of this template with ALLOW_MODIFY Yes and ACTIVE equal to 2;
            ' SingleOrDefault throws if more than one such row exists.
            Dim lSchedulerTemplate = Session.Context.RndvScht.SingleOrDefault(Function(x) x.SCHT = aId.Value AndAlso
                                                                                      x.ALLOW_MODIFY = AllowModify.Yes AndAlso
                                                                                      CInt(x.ACTIVE) = 2)
            ' Only the header fields are mapped; attributes, access rights, event templates and
            ' translations are not loaded in this path.
            If (lSchedulerTemplate IsNot Nothing) Then
                Dim lReturn As New SchedulerTemplateFullDTO
                CustomMapper.Map(lSchedulerTemplate, lReturn)
                Return lReturn
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Builds a DTO for a brand-new template from default configuration rows without adding
        ''' anything to the context; only the sequence number for SCHT is taken here.
        ''' </summary>
        Friend Function CreateSchedulerTemplate() As SchedulerTemplateFullDTO Implements ISchedulerTemplate.CreateSchedulerTemplate
            ' The object-type row supplies DEF_LC and LOG_HS for the new record; FirstOrDefault
            ' takes the first match if several exist.
            Dim lDefLifeCycle = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = ObjectType.SchedulerTemplate).Select(Function(lDef) lDef).FirstOrDefault()
            ' The RndvLcTr row for DEF_LC with SS_FROM 1000002D supplies, through SS_TO, the SS
            ' value the new record starts in.
            Dim lDefValidTo = (From lSs In Session.Context.RndvLcTr
                               Where lSs.LC = lDefLifeCycle.DEF_LC AndAlso lSs.SS_FROM = 1000002D
                               Select lSs).FirstOrDefault()
            ' The RndvSs row matching that SS_TO supplies the ACTIVE and ALLOW_MODIFY flags copied
            ' into the record.
            Dim lLifeCycleParameters = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = lDefValidTo.SS_TO).Select(Function(lFlags) lFlags).FirstOrDefault()
            ' Only rows with ACTIVE 1 qualify; this row provides both LC_VERSION and the NAME
            ' shown as LifeCycleDescription.
            Dim lDefaultLfeCycle = (From lLifeCycle In Session.Context.RndvLc
                                    Where lLifeCycle.LC = lDefLifeCycle.DEF_LC And CInt(lLifeCycle.ACTIVE) = 1
                                    Select lLifeCycle).FirstOrDefault()
            ' The RndvLc row with LC_DESC "SCH" and ACTIVE 1 fills SCH_LC and SCH_LC_VERSION.
            Dim leDefSchedulerLifeCycle = Session.Context.RndvLc.Where(Function(lLifeCycle) lLifeCycle.LC_DESC = "SCH" And CInt(lLifeCycle.ACTIVE) = 1).Select(Function(lLifeCycle) lLifeCycle).FirstOrDefault()

            Dim lNewRecord As New Global.RnD.Model.EF.RndvScht

            'Header properties
            lNewRecord.SCHT = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvScht)()
            ' The ACTIVE and ALLOW_MODIFY flags come from the RndvSs row, so the new record
            ' matches the state that the SS value points to.
            lNewRecord.ACTIVE = lLifeCycleParameters.ACTIVE
            lNewRecord.ALLOW_MODIFY = lLifeCycleParameters.ALLOW_MODIFY
            lNewRecord.AR = RnD.Common.Enums.AccessRight.Write
            lNewRecord.LC = lDefLifeCycle.DEF_LC
            lNewRecord.LC_VERSION = lDefaultLfeCycle.VERSION
            lNewRecord.LOG_HS = lDefLifeCycle.LOG_HS
            lNewRecord.SS = lDefValidTo.SS_TO
            lNewRecord.VERSION = 1D
            ' A new template starts at version 1, with AR Write and INHERIT_AU set to No.
            lNewRecord.INHERIT_AU = ThreeState.No
            lNewRecord.SCH_LC = leDefSchedulerLifeCycle.LC
            lNewRecord.SCH_LC_VERSION = leDefSchedulerLifeCycle.VERSION

            'Map db model to DTO
            Dim lNewSchedulerTemplate As New SchedulerTemplateFullDTO
            ' The entity is built first and then mapped, so the DTO gets the same defaults the
            ' database row would have.
            CustomMapper.Map(lNewRecord, lNewSchedulerTemplate)
            'add readonly constructed data
            lNewSchedulerTemplate.LifeCycleDescription = lDefaultLfeCycle.NAME

            'We calculate the allowed AR
            Dim lAccessRigthManager As New AccessRight.AccessRightsManager(Session)
            ' Attributes start empty, while access rights are computed by AccessRightsManager for
            ' the scheduler template object type.
            lNewSchedulerTemplate.Attributes = New List(Of AttributeDTO)
            lNewSchedulerTemplate.AccessRights = lAccessRigthManager.GetInitialAccessRights(ObjectType.SchedulerTemplate)
            Return lNewSchedulerTemplate
        End Function
        ''' <summary>
        ''' Saves the differences between two DTOs of one template, inserting the header row when
        ''' needed and then updating attributes, access rights, event templates and translations for
        ''' the new ID and version.
        ''' </summary>
        Friend Sub UpdateSchedulerTemplate(aNewSchedulerTemplate As SchedulerTemplateFullDTO, aOldSchedulerTemplate As SchedulerTemplateFullDTO) Implements ISchedulerTemplate.UpdateSchedulerTemplate
            ' lInsertCalled marks a brand-new template so the old child lists are ignored and
            ' every child is written as an addition.
            Dim lInsertCalled = False
            Dim lComparer = CompareObjectsUtils.GetObjectComparer(GetType(SchedulerTemplateFullDTO))
            ' Version 1 with ID 0 means nothing is stored yet; the ID is taken from the sequence
            ' and the stored-row check is skipped.
            If (aNewSchedulerTemplate.ObjectVersion.Value = 1 AndAlso aNewSchedulerTemplate.ID.Value = 0) Then
                aNewSchedulerTemplate.ID = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvScht)()
                lInsertCalled = True
            Else
                ' Reads the stored flags of the old ID and version into HasComputedAllowModify,
                ' whose AllowModify decides whether the row can be changed.
                Dim lSchedulerTemplate = (From lScht In Session.Context.RndvScht
                                          Where lScht.SCHT = aOldSchedulerTemplate.ID AndAlso lScht.VERSION = aOldSchedulerTemplate.ObjectVersion
                                          Select New HasComputedAllowModify With {
                                                .StatusAllowModify = lScht.ALLOW_MODIFY,
                                                .AccessRight = lScht.AR
                                                }).SingleOrDefault

                ' With no stored row the check is skipped and the save continues; a row that
                ' exists but is not modifiable is rejected.
                If (lSchedulerTemplate IsNot Nothing AndAlso lSchedulerTemplate.AllowModify <> AllowModify.Yes) Then
                    ' On a non-modifiable row with AR Write, only translations may still change.
                    If (lSchedulerTemplate.AccessRight = RnD.Common.Enums.AccessRight.Write) Then
                        Dim lTranslationComparisonResult = lComparer.Compare(aNewSchedulerTemplate.Translations, aOldSchedulerTemplate.Translations)
                        ' When translations differ, only they are saved and the method returns
                        ' before the header and child updates run.
                        If (lTranslationComparisonResult.Differences.Any) Then
                            MultiLanguage.UpdateTranslations(aNewSchedulerTemplate)
                            Return
                        End If
                        Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                    End If
                    Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                End If
            End If
            ' Compares the complete DTOs; the result drives both the header update and the refresh
            ' of the scheduler life cycle version.
            Dim lComparisonResult = lComparer.Compare(aNewSchedulerTemplate, aOldSchedulerTemplate)

            If (lComparisonResult.Differences.Any) Then
                ' When SchedulerLifeCycleID changed, its version is replaced by the active version
                ' found for the new ID, so the DTO never pairs a new ID with an old version.
                If (lComparisonResult.Differences.Any(Function(x) x.PropertyName.Equals("SchedulerLifeCycleID"))) Then
                    Dim lActiveVersion = VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvLc)(aNewSchedulerTemplate.SchedulerLifeCycleID, -1D)
                    aNewSchedulerTemplate.SchedulerLifeCycleVersion = lActiveVersion
                End If
                ' The header is written only when something differs; the child updates below run
                ' either way.
                UpdateSchedulerTemplateRecord(aNewSchedulerTemplate, lComparisonResult, aOldSchedulerTemplate)
            End If

            ' Looked up after the header insert or update so attributes are attached to the row
            ' for the current ID and version.
            Dim lSchedulerTemplateDB = Session.Context.RndvScht.FindFast(Session.Context, aNewSchedulerTemplate.ID, aNewSchedulerTemplate.ObjectVersion)

            ' Null collections become empty lists; for a new template the old side is always
            ' empty, so every item counts as added.
            Attributes.Update(If(aNewSchedulerTemplate.Attributes IsNot Nothing,
                                 aNewSchedulerTemplate.Attributes.ToList,
                                 New List(Of AttributeDTO)),
                             If(aOldSchedulerTemplate.Attributes IsNot Nothing AndAlso Not lInsertCalled,
                                 aOldSchedulerTemplate.Attributes.ToList,
                                 New List(Of AttributeDTO)), lSchedulerTemplateDB)

            ' aOldSchedulerTemplate.AccessRights may already have been emptied by
            ' UpdateSchedulerTemplateRecord when it inserted a new row, which makes all new access
            ' rights count as additions.
            AccessRights.Update(If(aNewSchedulerTemplate.AccessRights IsNot Nothing,
                                aNewSchedulerTemplate.AccessRights,
                                New List(Of AccessRightDTO)),
                            If(aOldSchedulerTemplate.AccessRights IsNot Nothing AndAlso Not lInsertCalled,
                                 aOldSchedulerTemplate.AccessRights,
                                 New List(Of AccessRightDTO)), aNewSchedulerTemplate.ID, aNewSchedulerTemplate.ObjectVersion)

            EventTemplates.Update(If(aNewSchedulerTemplate.EventTemplates IsNot Nothing,
                                aNewSchedulerTemplate.EventTemplates.ToList,
                                New List(Of SchedulerTemplateEventTemplateFullDTO)),
                            If(aOldSchedulerTemplate.EventTemplates IsNot Nothing AndAlso Not lInsertCalled,
                                 aOldSchedulerTemplate.EventTemplates.ToList,
                                 New List(Of SchedulerTemplateEventTemplateFullDTO)), aNewSchedulerTemplate.ID, aNewSchedulerTemplate.ObjectVersion)

            ' Translations are saved last, after the header row exists for this ID and version.
            MultiLanguage.UpdateTranslations(aNewSchedulerTemplate)
        End Sub

#Region " Private methods "

        ''' <summary>
        ''' Adds a new RndvScht row built from the DTO, with fixed flags, resolved life cycle
        ''' versions and audit information; aBaseEntityVersion marks a copy made from another
        ''' version, and aOldSchedulerTemplateDto marks a change audited against the old values.
        ''' </summary>
        Private Sub InsertSchedulerTemplate(aNewSchedulerTemplateDto As SchedulerTemplateFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldSchedulerTemplateDto As SchedulerTemplateFullDTO = Nothing)
            Dim lNewRecord As New Global.RnD.Model.EF.RndvScht
            CustomMapper.Map(aNewSchedulerTemplateDto, lNewRecord)
            ' The duplicate check runs in a separate session created from the current one, apart
            ' from the context the new row is added to.
            Using lReadContext As ISession(Of Global.RnD.Model.EF.RnDConnection) = Factory.SessionFactoryLocator.Factory.Create(Session)
                ' The short description must be unique ignoring case among rows of other
                ' templates; rows with the same SCHT, such as its earlier versions, may share it.
                If lReadContext.Context.RndvScht.Where(Function(lScht) lScht.SHORT_DESC.ToLower = lNewRecord.SHORT_DESC.ToLower AndAlso lScht.SCHT <> lNewRecord.SCHT).Select(Function(lScht) lScht).ToList().Any() Then
                    Throw New BusinessException(String.Format(GetTranslatedException("SameObjectShortDesc")))
                End If
            End Using
            ' Single throws unless exactly one RndvSs row has SS 1000003D; its flags become the
            ' row's ALLOW_MODIFY and ACTIVE.
            Dim lHeaderSs = Session.Context.RndvSs.Where(Function(lSs) lSs.SS = 1000003D).Select(Function(lSs) lSs).Single

            lNewRecord.ALLOW_MODIFY = lHeaderSs.ALLOW_MODIFY
            lNewRecord.ACTIVE = lHeaderSs.ACTIVE
            ' INHERIT_AU Undefined is stored as No; any other value is kept.
            lNewRecord.INHERIT_AU = If(lNewRecord.INHERIT_AU = ThreeState.Undefined, ThreeState.No, lNewRecord.INHERIT_AU)
            lNewRecord.SS = 1000003D

            ' LC_VERSION is resolved from the active version of LC rather than taken from the DTO.
            Dim lActiveVersionLC = VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvLc)(lNewRecord.LC, -1D)
            lNewRecord.LC_VERSION = lActiveVersionLC

            lNewRecord.SCH_LC = aNewSchedulerTemplateDto.SchedulerLifeCycleID
            ' SCH_LC comes from the DTO, and its version from TryGetActiveOrDefaultVersion, so a
            ' version is still set when no active one is found.
            Dim lActiveSchedulerTemplateLifeCycleVersion = VersionValidator.TryGetActiveOrDefaultVersion(Of Global.RnD.Model.EF.RndvLc)(lNewRecord.SCH_LC.Value, -1D, True).Version
            lNewRecord.SCH_LC_VERSION = lActiveSchedulerTemplateLifeCycleVersion

            lNewRecord.SCH_TK = aNewSchedulerTemplateDto.SchedulerTask
            ' For a copied version, the audit description receives the base version under the
            ' BaseEntityVersion key.
            If aBaseEntityVersion.HasValue Then
                Dim additionalWhatDescriptionProperties As New Dictionary(Of String, Object)
                additionalWhatDescriptionProperties.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription, aBaseEntityVersion)
                lNewRecord.SetAuditWhatDescription(What.leVersion601.GetDescription, Session, Nothing, additionalWhatDescriptionProperties)
            End If


            ' WHAT is assigned after the version audit call: without an old DTO it ends as leNew,
            ' otherwise leModify with an audit description built from the old values mapped to an
            ' entity.
            If aOldSchedulerTemplateDto Is Nothing Then
                lNewRecord.WHAT = What.leNew.GetDescription()
            Else
                lNewRecord.WHAT = What.leModify.GetDescription()
                Dim oldAccountDB As New Global.RnD.Model.EF.RndvScht
                CustomMapper.Map(aOldSchedulerTemplateDto, oldAccountDB)
                lNewRecord.SetAuditWhatDescription(lNewRecord.WHAT, Session, oldAccountDB, Nothing)
            End If

            ' The row is only added to the context here; nothing in this class saves the changes.
            Session.Context.RndvScht.AddFast(Session.Context, lNewRecord)
        End Sub

        ''' <summary>
        ''' Writes the header for the DTO's ID and version, inserting it when no such row exists and
        ''' otherwise changing the stored row in place.
        ''' </summary>
        Private Sub UpdateSchedulerTemplateRecord(aSchedulerTemplateDto As SchedulerTemplateFullDTO, aComparisonResult As ComparisonResult, aOldSchedulerTemplate As SchedulerTemplateFullDTO)
            Dim lDBSchedulerTemplate = Session.Context.RndvScht.FindFast(Session.Context, aSchedulerTemplateDto.ID, aSchedulerTemplateDto.ObjectVersion)

            ' No row for this ID and version means a new template or a new version must be
            ' inserted.
            If lDBSchedulerTemplate Is Nothing Then
                ' Clearing the old access rights affects the caller, which passes this same object
                ' to AccessRights.Update afterwards.
                aOldSchedulerTemplate.AccessRights = New List(Of AccessRightDTO)
                ' With the same ID the row is inserted as new; with a different ID the old DTO is
                ' passed so the insert is audited as a change.
                If aSchedulerTemplateDto.ID = aOldSchedulerTemplate.ID Then
                    InsertSchedulerTemplate(aSchedulerTemplateDto, Nothing)
                Else
                    InsertSchedulerTemplate(aSchedulerTemplateDto, Nothing, aOldSchedulerTemplate)
                End If
            Else
                ' The stored row is mapped to a DTO, the comparison result is applied to that
                ' copy, and the copy is mapped back onto the tracked entity.
                Dim lSchedulerTemplateDto As New SchedulerTemplateFullDTO
                CustomMapper.Map(lDBSchedulerTemplate, lSchedulerTemplateDto)
                aComparisonResult.SetObjectDifferenceOnly(lSchedulerTemplateDto)
                CustomMapper.Map(lSchedulerTemplateDto, lDBSchedulerTemplate)
                lDBSchedulerTemplate.INHERIT_AU = If(lDBSchedulerTemplate.INHERIT_AU = ThreeState.Undefined, ThreeState.No, lDBSchedulerTemplate.INHERIT_AU)
                ' SCH_LC_VERSION is set from the DTO, which UpdateSchedulerTemplate may have just
                ' refreshed for a changed SchedulerLifeCycleID.
                lDBSchedulerTemplate.SCH_LC_VERSION = aSchedulerTemplateDto.SchedulerLifeCycleVersion
                ' Every in-place header update is audited with the leModify606 description.
                lDBSchedulerTemplate.WHAT = What.leModify606.GetDescription()
                Session.Context.Entry(lDBSchedulerTemplate).CurrentValues.SetValues(lDBSchedulerTemplate)
            End If
        End Sub
        ''' <summary>
        ''' Copies each language row of the parent version to the current version, keeping SCHT,
        ''' LANG_ID, SHORT_DESC and DESCRIPTION.
        ''' </summary>
        Private Sub AddTranslationsToStandardProperties(aParentID As Decimal?, aParentVersion As Decimal?, aCurrentVersion As Decimal?)
            Dim lSelectedSchedulerTemplates As IQueryable(Of Global.RnD.Model.EF.RndvSchtLang) = (From x In Session.Context.RndvSchtLang
                                                                                       Where x.SCHT = aParentID.Value AndAlso
                                                                                             x.VERSION = aParentVersion.Value)
            ' A parent version with no language rows adds nothing; each found row produces exactly
            ' one new row for aCurrentVersion.
            For Each lRecord In lSelectedSchedulerTemplates
                Dim lNewTranslation As Global.RnD.Model.EF.RndvSchtLang = New Global.RnD.Model.EF.RndvSchtLang With {
                    .SCHT = lRecord.SCHT,
                    .VERSION = aCurrentVersion.Value,
                    .LANG_ID = lRecord.LANG_ID,
                    .SHORT_DESC = lRecord.SHORT_DESC,
                    .DESCRIPTION = lRecord.DESCRIPTION
                }
                Session.Context.RndvSchtLang.Add(lNewTranslation)
            Next
        End Sub
        ''' <summary>
        ''' Created on first use with this instance's Session and reused afterwards, so GetFull,
        ''' CreateNewVersion and UpdateSchedulerTemplate share one helper.
        ''' </summary>
        Private mSchedulerTemplateAccessRights As SchedulerTemplateAccessRights
        Private ReadOnly Property AccessRights As SchedulerTemplateAccessRights
            Get
                If mSchedulerTemplateAccessRights Is Nothing Then
                    mSchedulerTemplateAccessRights = New SchedulerTemplateAccessRights(Session)
                End If
                Return mSchedulerTemplateAccessRights
            End Get
        End Property
        ''' <summary>
        ''' Lazily created like the access rights helper, holding the event template relations for
        ''' reads and updates.
        ''' </summary>
        Private mSchedulerTemplateEventTemplates As SchedulerTemplateEventTemplates
        Private ReadOnly Property EventTemplates As SchedulerTemplateEventTemplates
            Get
                If mSchedulerTemplateEventTemplates Is Nothing Then
                    mSchedulerTemplateEventTemplates = New SchedulerTemplateEventTemplates(Session)
                End If
                Return mSchedulerTemplateEventTemplates
            End Get
        End Property
        ''' <summary>
        ''' Lazily created helper for attributes, used both for loading headers and for updating
        ''' them against the stored entity.
        ''' </summary>
        Private mAttributes As SchedulerTemplateAttributes
        Private ReadOnly Property Attributes As SchedulerTemplateAttributes
            Get
                If mAttributes Is Nothing Then
                    mAttributes = New SchedulerTemplateAttributes(Session)
                End If
                Return mAttributes
            End Get
        End Property

#End Region

    End Class
End Namespace
