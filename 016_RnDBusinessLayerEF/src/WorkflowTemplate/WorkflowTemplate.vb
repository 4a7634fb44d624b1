' Loads, creates and saves versioned workflow templates, each keyed by an id plus a version
' number, together with their own workflow lifecycle, info profiles, attributes, access rights and
' translations. Reads go through GetHeader, which can resolve version -1 to the active version,
' and GetFull, which adds relations and lifecycle data to that header. Writes enter through
' UpdateWorkflowTemplate: it first saves the template's lifecycle through the lifecycle manager,
' then inserts or patches the template row, and only then syncs the child collections against the
' new row. CreateNewVersion copies a full template into the next free version number with the same
' steps. Helper objects for the child collections are built lazily and share this instance's
' Session.
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports Microsoft.VisualBasic.CompilerServices
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.LifeCycle
Imports RnD.BusinessLayer.EF.StateSet
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.WorkflowTemplate
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace WorkflowTemplate


    ''' <summary>
    ''' This class is used for workflow templates
    ''' </summary>
    Partial Public Class WorkflowTemplate
        Inherits BusinessObject
        Implements IWorkflowTemplate

        ''' <summary>
        ''' Friend, so instances are built only inside this assembly. The session passed here is the
        ''' context through which every query and write of this class runs, including those of the
        ''' lazily created helpers.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <inheritDoc />
        Public Function GetFull(aWorkflowTemplate As Decimal?, aWorkflowTemplateVersion As Decimal?) As WorkflowTemplateFullDTO Implements IWorkflowTemplate.GetFull
            ' When GetHeader finds no row, the mapping yields Nothing, the If below is skipped and
            ' the method returns Nothing without loading any relations.
            Dim lWorkflowTemplate = Mapper.Map(Of WorkflowTemplateHeaderDTO, WorkflowTemplateFullDTO)(GetHeader(aWorkflowTemplate, aWorkflowTemplateVersion))
            If lWorkflowTemplate IsNot Nothing Then

                ' Attributes and access rights are deliberately left empty here. CreateNewVersion
                ' reloads them itself from the stored headers before copying.
                lWorkflowTemplate.Attributes = New List(Of AttributeDTO)()
                lWorkflowTemplate.AccessRights = New List(Of AccessRightDTO)()
                ' Info profiles are read for the header's own id and version. That version can
                ' differ from the requested one when -1 was resolved to the active version.
                lWorkflowTemplate.InfoProfiles = InfoProfiles.GetFullRelations(lWorkflowTemplate.ID, lWorkflowTemplate.ObjectVersion)

                ' Value throws when the header has no workflow lifecycle id or version, so any
                ' template read through GetFull must reference a lifecycle.
                lWorkflowTemplate.StatusTransitions = LifeCycle.GetStatusTransitions(lWorkflowTemplate.WorkflowLifeCycle.Value, lWorkflowTemplate.WorkflowLifeCycleVersion.Value).ToList()
                ' Statuses are limited to the ids GetStatusIds collects: the fixed id 1000002,
                ' each from and to status of the transitions loaded just above, and the statuses
                ' linked to this lifecycle version. For this reason the transitions must be loaded
                ' first.
                lWorkflowTemplate.Statuses = LifeCycle.GetLifeCycleStatuses(lWorkflowTemplate.WorkflowLifeCycle.Value, lWorkflowTemplate.WorkflowLifeCycleVersion.Value, GetStatusIds(lWorkflowTemplate.WorkflowLifeCycle.Value, lWorkflowTemplate.WorkflowLifeCycleVersion.Value, lWorkflowTemplate.StatusTransitions))

                ' Translations and the list of localizable properties are read for the DTO once
                ' its relations are filled.
                lWorkflowTemplate.Translations = MultiLanguage.GetTranslations(lWorkflowTemplate)
                lWorkflowTemplate.LocalizableProperties = MultiLanguage.GetProperties(lWorkflowTemplate)
            End If
            Return lWorkflowTemplate
        End Function

        ''' <inheritDoc />
        Public Function GetHeader(aWorkflowTemplate As Decimal?, aWorkflowTemplateVersion As Decimal?) As WorkflowTemplateHeaderDTO Implements IWorkflowTemplate.GetHeader
            'Handle the case when wft.version = -1 (active version should be searched instead of latest).
            If aWorkflowTemplateVersion = -1 Then
                ' Version -1 asks for the active version. If no active version exists, the
                ' variable stays -1 and the query below only matches a row stored with version -1.
                ' A Nothing version compares as Nothing, so the If is skipped.
                Dim lActiveVersion = VersionValidator.TryGetActiveVersion(Of RndvWfTp)(aWorkflowTemplate.Value, aWorkflowTemplateVersion.Value)
                If lActiveVersion IsNot Nothing Then
                    aWorkflowTemplateVersion = lActiveVersion.Version
                End If
            End If
            ' SingleOrDefault returns Nothing when no row matches and throws when more than one
            ' row shares the same id and version.
            Return Session.Context.RndvWfTp.
                Where(Function(lWt) lWt.WF_TP = aWorkflowTemplate AndAlso lWt.WF_TP_VERSION = aWorkflowTemplateVersion).
                Select(CustomMapper.RndvWfTp_HeaderDto).
                SingleOrDefault()
        End Function

        ''' <summary>
        ''' Gets a full workflow template and makes new version of it
        ''' Remark: This function is internal and should only be used inside 'UpdateWorkflowTemplate' action, where it
        ''' has transactional coverage. Calling it alone, without coverage, will cause UI inconsistence.
        ''' </summary>
        ''' <param name="aId">Workflow template id</param>
        ''' <param name="aVersion">Workflow template version</param>
        Friend Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As WorkflowTemplateFullDTO Implements IWorkflowTemplate.CreateNewVersion
            ' The base version is loaded in full. A missing template stops the copy with a
            ' translated error before anything is written.
            Dim lWorkflowTemplate = GetFull(aId, aVersion)
            If lWorkflowTemplate Is Nothing Then Throw New Exception(GetTranslatedException("GetWorkflowTemplate"))

            ' Unlike GetFull, the access right and attribute headers of the base version are
            ' loaded here, so that they can be inserted again under the new version. The copy
            ' starts with no effective-from or effective-till dates.
            lWorkflowTemplate.AccessRights = AccessRights.GetHeaders(aId.Value, aVersion.Value)
            lWorkflowTemplate.Attributes = Attributes.GetHeaders(aId.Value, aVersion.Value)
            lWorkflowTemplate.EffectiveFrom = Nothing
            lWorkflowTemplate.EffectiveTill = Nothing

            ' The base version is kept for the audit description. The new number is the highest
            ' stored version plus one, not aVersion plus one. For example, with stored versions 1,
            ' 2 and 5, copying version 2 produces version 6.
            Dim lBaseVersion = lWorkflowTemplate.ObjectVersion
            lWorkflowTemplate.ObjectVersion = GetNextPossibleVersion(aId.Value)

            ' A base version exists, so the maximum is at least 1 and the next version is at least
            ' 2. Any smaller result is rejected with a translated error before anything is
            ' inserted.
            If lWorkflowTemplate.ObjectVersion < 2 Then Throw New Exception(GetTranslatedException("GetMaxVersionWorkflowTemplate"))
            ' Counters are cleared on the copied info profiles so that the new version starts its
            ' info runs fresh.
            ResetAFCounters(lWorkflowTemplate)
            ' The workflow lifecycle is versioned as well. The copied template is pointed at the
            ' new lifecycle version that the lifecycle manager returns, before the row is built
            ' from the DTO.
            Dim lNewWorkflowTemplateLc = LifeCycle.CreateNewVersion(lWorkflowTemplate.WorkflowLifeCycle, lWorkflowTemplate.WorkflowLifeCycleVersion)
            lWorkflowTemplate.WorkflowLifeCycle = lNewWorkflowTemplateLc.ID
            lWorkflowTemplate.WorkflowLifeCycleVersion = lNewWorkflowTemplateLc.Version
            ' The base version is passed so that InsertWorkflowTemplate writes a version-change
            ' audit description. No old DTO is passed, so the row's WHAT becomes the inserted
            ' value.
            InsertWorkflowTemplate(lWorkflowTemplate, lBaseVersion, Nothing)
            ' The entity for the new id and version is looked up so that attributes can be
            ' attached to it. An empty old list makes every copied attribute an insert.
            Dim lNewWorkflowTemplate = Session.Context.RndvWfTp.FindFast(Session.Context, lWorkflowTemplate.ID, lWorkflowTemplate.ObjectVersion)
            Attributes.Update(lWorkflowTemplate.Attributes.ToList(), New List(Of AttributeDTO), lNewWorkflowTemplate)

            ' Info profiles whose attribute list exists but is empty get their attribute headers
            ' loaded, keyed by the profile's own template and version fields. Lists that are
            ' Nothing or already filled are left as they are.
            For Each lInfoProfile In lWorkflowTemplate.InfoProfiles
                If lInfoProfile.Attributes IsNot Nothing AndAlso Not lInfoProfile.Attributes.Any() Then
                    lInfoProfile.Attributes = WorkflowTemplateInfoProfileAttributes.GetHeaders(lInfoProfile.WF_TP, lInfoProfile.Version, lInfoProfile.IP, lInfoProfile.IP_Version, lInfoProfile.Sequence)
                End If
            Next

            ' Passing empty old lists makes the info profile update and the access right update
            ' insert every item under the new version.
            InfoProfiles.Update(lWorkflowTemplate.InfoProfiles.ToList(), New List(Of WorkflowTemplateInfoProfileFullDTO), lWorkflowTemplate.ID, lWorkflowTemplate.ObjectVersion)
            'We should rewrite Translations and AccessRights or main translations will stay for version 1
            AccessRights.Update(lWorkflowTemplate.AccessRights, New List(Of AccessRightDTO), lWorkflowTemplate.ID, lWorkflowTemplate.ObjectVersion)
            ' Translation rows are copied only when the new version is more than one above the
            ' base. For example, base 2 and new 3 copies nothing, while base 2 and new 6 copies
            ' the version 2 rows to version 6.
            If lWorkflowTemplate.ObjectVersion - aVersion > 1 Then
                AddTranslationsToStandardProperties(aId, aVersion, lWorkflowTemplate.ObjectVersion)
            End If

            ' The returned DTO carries the new version number and the new lifecycle id and
            ' version.
            Return lWorkflowTemplate
        End Function

        ''' <inheritDoc />
        Friend Function GetEditableVersion(aId As Decimal?) As WorkflowTemplateFullDTO Implements IWorkflowTemplate.GetEditableVersion
            ' The editable version is the single row of this id that allows modification and is
            ' not active. SingleOrDefault throws if two such versions exist. Value throws when aId
            ' is Nothing.
            Dim lRndvWfTp = Session.Context.RndvWfTp.SingleOrDefault(Function(x) x.WF_TP = aId.Value AndAlso x.ALLOW_MODIFY = AllowModify.Yes AndAlso x.ACTIVE = NullableBool.False)

            If lRndvWfTp IsNot Nothing Then
                Dim lWorkflowTemplate As New WorkflowTemplateFullDTO()
                ' Only the row itself is mapped. Info profiles, attributes, access rights and
                ' lifecycle data are not loaded here.
                CustomMapper.Map(lRndvWfTp, lWorkflowTemplate)
                Return lWorkflowTemplate
            Else
                Return Nothing
            End If
        End Function

        ''' <inheritDoc />
        Friend Function CreateWorkflowTemplate() As WorkflowTemplateFullDTO Implements IWorkflowTemplate.CreateWorkflowTemplate
            ' Builds an unsaved template in memory from the workflow template object definition,
            ' which supplies the default lifecycle and the log setting. The lines that follow read
            ' this definition, its first transition and its status directly, so all three must
            ' exist.
            Dim lObjDef = (From lDef In Session.Context.RndvObjects Where lDef.OBJECT = RnD.Common.Enums.ObjectType.WorkflowTemplate Select lDef).FirstOrDefault()
            ' The new template's status is the target of the first transition that leaves status
            ' 1000002 in the default lifecycle. That status row supplies the ACTIVE and
            ' ALLOW_MODIFY flags.
            Dim lObjectStatusTransition = (From lSs In Session.Context.RndvLcTr Where lSs.LC = lObjDef.DEF_LC AndAlso lSs.SS_FROM = 1000002 Select lSs).FirstOrDefault()
            Dim lStatusFlags = (From lFlags In Session.Context.RndvSs Where lFlags.SS = lObjectStatusTransition.SS_TO Select lFlags).FirstOrDefault()

            Dim lWorkflowTemplate As New WorkflowTemplateFullDTO()
            Dim lRndvWfTp As New RndvWfTp()
            ' The active version of the default lifecycle sets LC_VERSION, and its NAME becomes
            ' the DTO's LifeCycleDescription.
            Dim lRndvLc = (From lLifeCycle In Session.Context.RndvLc Where lLifeCycle.LC = lObjDef.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True Select lLifeCycle).FirstOrDefault()
            ' The id is drawn from the sequence here, before the template is saved.
            lRndvWfTp.WF_TP = SequenceGenerator.GetSequence(Of RndvWfTp)()
            lRndvWfTp.ACTIVE = lStatusFlags.ACTIVE
            lRndvWfTp.ALLOW_MODIFY = lStatusFlags.ALLOW_MODIFY
            ' A workflow lifecycle id of 0 with version 1 marks that no lifecycle exists yet.
            ' UpdateWorkflowTemplate treats id 0 as a lifecycle to create.
            lRndvWfTp.WF_LC = 0
            lRndvWfTp.WF_LC_VERSION = 1
            ' The creator starts with Write access to a version 1 template that inherits, with the
            ' log setting taken from the object definition.
            lRndvWfTp.AR = RnD.Common.Enums.AccessRight.Write
            lRndvWfTp.LC = lObjDef.DEF_LC
            lRndvWfTp.LC_VERSION = lRndvLc.VERSION
            lRndvWfTp.LOG_HS = lObjDef.LOG_HS
            lRndvWfTp.SS = lObjectStatusTransition.SS_TO
            lRndvWfTp.WF_TP_VERSION = 1
            lRndvWfTp.INHERIT_AU = ThreeState.Yes
            CustomMapper.Map(lRndvWfTp, lWorkflowTemplate)
            lWorkflowTemplate.LifeCycleDescription = lRndvLc.NAME
            ' The access rights manager supplies the default access rights for workflow templates.
            ' Attributes start as an empty list.
            Dim lManager = New AccessRight.AccessRightsManager(Session)

            ' Initialize empty list of attributes
            lWorkflowTemplate.Attributes = New List(Of AttributeDTO)
            lWorkflowTemplate.AccessRights = lManager.GetInitialAccessRights(RnD.Common.Enums.ObjectType.WorkflowTemplate)

            Return lWorkflowTemplate
        End Function

        ''' <inheritDoc />
        Friend Sub UpdateWorkflowTemplate(aNewWorkflowTemplate As WorkflowTemplateFullDTO, aOldWorkflowTemplate As WorkflowTemplateFullDTO) Implements IWorkflowTemplate.UpdateWorkflowTemplate
            ' When lAttributesCleared is True, the old DTO's attributes, info profiles and access
            ' rights are ignored, so every item in the new DTO is inserted. When lLifeCycleChanged
            ' is True, the lifecycle keys on statuses and transitions are reset before saving and
            ' filled in again afterwards.
            Dim lAttributesCleared = False
            Dim lLifeCycleChanged = False
            ' One comparer configured for this DTO type serves both the translations-only check
            ' and the full diff further down.
            Dim lCompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(WorkflowTemplateFullDTO))
            ' A DTO with version 1 and id 0 counts as a brand-new template. Value throws if either
            ' field is Nothing.
            If aNewWorkflowTemplate.ObjectVersion.Value = 1 AndAlso aNewWorkflowTemplate.ID.Value = 0 Then
                ' A new workflow template is created.
                '  - Generate a new ID.
                aNewWorkflowTemplate.ID = SequenceGenerator.GetSequence(Of RndvWfTp)()

                ' The template is detached from any lifecycle it was copied from, so that a
                ' separate lifecycle is built instead of the old one being changed.
                If aOldWorkflowTemplate IsNot Nothing Then
                    ' When creating a new workflow template, always set a
                    ' corresponding new lifecycle version with a generated id.
                    aNewWorkflowTemplate.WorkflowLifeCycle = 0
                    aNewWorkflowTemplate.WorkflowLifeCycleVersion = 1
                    lLifeCycleChanged = True
                End If

                ResetAFCounters(aNewWorkflowTemplate)

                lAttributesCleared = True
            Else
                ' No new workflow template created.
                ' Check if user has edit permissions
                Dim lRndvWfTp = Session.Context.RndvWfTp.Where(Function(lWt) lWt.WF_TP = aOldWorkflowTemplate.ID AndAlso lWt.WF_TP_VERSION = aOldWorkflowTemplate.ObjectVersion).
                    Select(Function(lWt) New HasComputedAllowModify() With {
                        .StatusAllowModify = lWt.ALLOW_MODIFY,
                        .AccessRight = lWt.AR
                    }).
                    SingleOrDefault

                ' For an existing row, the stored ALLOW_MODIFY and access right are combined into
                ' a computed AllowModify value. If the row is missing, this check is skipped and
                ' the save goes on.
                If lRndvWfTp IsNot Nothing AndAlso lRndvWfTp.AllowModify <> AllowModify.Yes Then

                    ' A row that cannot be modified still accepts translation changes, but only
                    ' from users with Write access.
                    If lRndvWfTp.AccessRight <> RnD.Common.Enums.AccessRight.Write Then
                        Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                    Else
                        ' The save goes through only when the translations differ, and then only
                        ' the translations are written. All other edits in the DTO are dropped on
                        ' this path.
                        If Not lCompareLogic.Compare(aNewWorkflowTemplate.Translations, aOldWorkflowTemplate.Translations).Differences.Any() Then
                            Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                        Else
                            'Only the translations may be changed here, so do not save other properties
                            MultiLanguage.UpdateTranslations(aNewWorkflowTemplate)
                            Return
                        End If
                    End If
                End If
            End If

            ' The template's lifecycle DTOs are built from the template's own fields. Its short
            ' description serves as both the name and the short description of the lifecycle.
            ' Value throws when WorkflowLifeCycle is Nothing.
            Dim lLifeCycle = New LifeCycleFullDTO() With {
                .ID = aNewWorkflowTemplate.WorkflowLifeCycle.Value,
                .Version = aNewWorkflowTemplate.WorkflowLifeCycleVersion,
                .Name = aNewWorkflowTemplate.ShortDescription,
                .ShortDescription = aNewWorkflowTemplate.ShortDescription,
                .Description = aNewWorkflowTemplate.Description,
                .LifeCycle = aNewWorkflowTemplate.LifeCycle,
                .LifeCycleVersion = aNewWorkflowTemplate.LifeCycleVersion,
                .LifeCycleDescription = aNewWorkflowTemplate.LifeCycleDescription,
                .Statuses = aNewWorkflowTemplate.Statuses,
                .StatusTransitions = aNewWorkflowTemplate.StatusTransitions
            }

            ' This is the old counterpart for the lifecycle diff. It reads aOldWorkflowTemplate
            ' without any check, so callers must always pass an old DTO.
            Dim lOldLifeCycle = New LifeCycleFullDTO() With {
                .ID = aOldWorkflowTemplate.WorkflowLifeCycle.Value,
                .Version = aOldWorkflowTemplate.WorkflowLifeCycleVersion,
                .Name = aOldWorkflowTemplate.ShortDescription,
                .ShortDescription = aOldWorkflowTemplate.ShortDescription,
                .Description = aOldWorkflowTemplate.Description,
                .LifeCycle = aOldWorkflowTemplate.LifeCycle,
                .LifeCycleVersion = aOldWorkflowTemplate.LifeCycleVersion,
                .LifeCycleDescription = aOldWorkflowTemplate.LifeCycleDescription,
                .Statuses = aOldWorkflowTemplate.Statuses,
                .StatusTransitions = aOldWorkflowTemplate.StatusTransitions
            }

            ' Lifecycle id 0 means the lifecycle manager has to create a lifecycle, so its type is
            ' looked up by the value "STD_WF".
            If lLifeCycle.ID = 0 Then
                ' A new lifecycle is created. Get the corresponding lifecycle type.
                Dim lLifeCycleType = Session.Context.RndvLcType.Where(Function(l) l.LCTYPE_VALUE.Equals("STD_WF")).Select(Function(l) New LifeCycleTypeDTO() With {
                    .ID = l.LCTYPE, .LifeCycleType = l.LCTYPE_VALUE
                    }).FirstOrDefault

                ' The type value is parsed into the LifeCycleType enum to get its description, and
                ' Enum.Parse throws if the value is not a member. If no type row exists,
                ' LifeCycleTypes stays unset.
                If lLifeCycleType IsNot Nothing Then
                    lLifeCycleType.LifeCycleTypeDescription = EnumExtensions.GetDescription(DirectCast([Enum].Parse(GetType(LifeCycleType), lLifeCycleType.LifeCycleType), LifeCycleType))
                    lLifeCycle.LifeCycleTypes = New List(Of LifeCycleTypeDTO) From {lLifeCycleType}
                End If
            End If

            If lLifeCycleChanged Then
                ' Reset the lifecycle IDs of the statuses because it's a brand-new lifecycle,
                ' so that the LCM won't get confused.
                ' The LCM will instead insert new statuses.
                If lLifeCycle.Statuses IsNot Nothing Then
                    For Each lStatus In lLifeCycle.Statuses
                        lStatus.LifeCycleId = 0
                        lStatus.LifeCycleVersion = 1
                    Next
                End If

                ' The LCM will also insert new status transitions too.
                If lLifeCycle.StatusTransitions IsNot Nothing Then
                    For Each lStatusTransition As StatusTransitionDTO In lLifeCycle.StatusTransitions
                        lStatusTransition.LifeCycleID = 0
                        lStatusTransition.LifeCycleVersion = 1
                    Next
                End If
            End If

            ' Afterwards, ID and Version are read back from lLifeCycle. This relies on
            ' UpdateLifeCycle setting them on the DTO it was given, for example when it creates a
            ' lifecycle from id 0.
            LifeCycle.UpdateLifeCycle(lLifeCycle, lOldLifeCycle)
            aNewWorkflowTemplate.WorkflowLifeCycle = lLifeCycle.ID
            aNewWorkflowTemplate.WorkflowLifeCycleVersion = lLifeCycle.Version

            ' Set the new LC ID again for all new statuses
            If lLifeCycleChanged Then
                ' The saved lifecycle id and version are written back onto the template's statuses
                ' and transitions, so the diff below and the stored relations refer to the real
                ' lifecycle. Version.Value throws if the lifecycle came back without a version.
                If aNewWorkflowTemplate.Statuses IsNot Nothing Then
                    For Each lStatus In aNewWorkflowTemplate.Statuses
                        lStatus.LifeCycleId = lLifeCycle.ID
                        lStatus.LifeCycleVersion = lLifeCycle.Version.Value
                    Next
                End If

                ' Set the new LC ID for all new status transitions too.
                If aNewWorkflowTemplate.StatusTransitions IsNot Nothing Then
                    For Each lStatusTransition As StatusTransitionDTO In aNewWorkflowTemplate.StatusTransitions
                        lStatusTransition.LifeCycleID = lLifeCycle.ID
                        lStatusTransition.LifeCycleVersion = lLifeCycle.Version
                    Next
                End If
            End If

            ' The diff runs only after the lifecycle keys are settled, so a new lifecycle
            ' reference counts as a difference. The template row is written only when something
            ' differs.
            Dim lComparisonResult = lCompareLogic.Compare(aNewWorkflowTemplate, aOldWorkflowTemplate)

            If lComparisonResult.Differences.Any() Then
                UpdateWorkflowTemplateRecord(aNewWorkflowTemplate, lComparisonResult, aOldWorkflowTemplate)
            End If

            ' The row for the new id and version, whether it was just inserted or updated, becomes
            ' the owner entity for the attribute sync.
            Dim lCurrentWorkflowTemplate = Session.Context.RndvWfTp.FindFast(Session.Context, aNewWorkflowTemplate.ID, aNewWorkflowTemplate.ObjectVersion)

            ' Nothing lists are treated as empty. With lAttributesCleared set, the old list is
            ' empty, so every attribute in the new DTO is inserted.
            Attributes.Update(If(aNewWorkflowTemplate.Attributes IsNot Nothing, aNewWorkflowTemplate.Attributes.ToList(), New List(Of AttributeDTO)),
                If(aOldWorkflowTemplate.Attributes IsNot Nothing AndAlso Not lAttributesCleared, aOldWorkflowTemplate.Attributes.ToList(), New List(Of AttributeDTO)),
                lCurrentWorkflowTemplate)

            'cleaning happens inside the update infoprofiles method -> skipping delete case if template changes it's id, handled as an insert

            If lAttributesCleared Then
                ' For a new template, info profiles with an empty attribute list first get their
                ' stored attribute headers, so that these are inserted along with the profile.
                TryPopulateAttributes(aNewWorkflowTemplate)
            End If

            InfoProfiles.Update(If(aNewWorkflowTemplate.InfoProfiles IsNot Nothing, aNewWorkflowTemplate.InfoProfiles.ToList(), New List(Of WorkflowTemplateInfoProfileFullDTO)),
                If(aOldWorkflowTemplate.InfoProfiles IsNot Nothing AndAlso Not lAttributesCleared, aOldWorkflowTemplate.InfoProfiles.ToList(), New List(Of WorkflowTemplateInfoProfileFullDTO)),
                aNewWorkflowTemplate.ID,
                aNewWorkflowTemplate.ObjectVersion)

            ' Access rights follow the same rule. UpdateWorkflowTemplateRecord may already have
            ' emptied the old list when it inserted a row, which also turns every access right
            ' into an insert.
            AccessRights.Update(If(aNewWorkflowTemplate.AccessRights IsNot Nothing, aNewWorkflowTemplate.AccessRights, New List(Of AccessRightDTO)),
                If(aOldWorkflowTemplate.AccessRights IsNot Nothing AndAlso Not lAttributesCleared, aOldWorkflowTemplate.AccessRights, New List(Of AccessRightDTO)),
                aNewWorkflowTemplate.ID,
                aNewWorkflowTemplate.ObjectVersion)

            ' Translations are saved last, after the template's id and version are final.
            MultiLanguage.UpdateTranslations(aNewWorkflowTemplate)
        End Sub

        ''' <summary>
        ''' Takes the highest stored version of this template id and adds one. For example, with
        ''' versions 1, 3 and 4 stored, the result is 5.
        ''' </summary>
        Private Function GetNextPossibleVersion(aWfTp As Decimal) As Decimal
            Return Session.Context.RndvWfTp.Where(Function(t) t.WF_TP = aWfTp).Select(Function(x) x.WF_TP_VERSION).Max() + 1
        End Function

        ''' <summary>
        ''' Repeats the info profile attribute loading from CreateNewVersion. A Nothing template, a
        ''' Nothing profile list and profiles whose attribute list is Nothing or already filled are
        ''' all left untouched.
        ''' </summary>
        Private Sub TryPopulateAttributes(aWorkflowTemplate As WorkflowTemplateFullDTO)
            If aWorkflowTemplate IsNot Nothing AndAlso aWorkflowTemplate.InfoProfiles IsNot Nothing Then
                For Each lInfoProfile In aWorkflowTemplate.InfoProfiles
                    If lInfoProfile.Attributes IsNot Nothing AndAlso Not lInfoProfile.Attributes.Any() Then
                        lInfoProfile.Attributes = WorkflowTemplateInfoProfileAttributes.GetHeaders(lInfoProfile.WF_TP, lInfoProfile.Version, lInfoProfile.IP, lInfoProfile.IP_Version, lInfoProfile.Sequence)
                    End If
                Next
            End If
        End Sub

        Private Sub UpdateWorkflowTemplateRecord(aWorkflowTemplateDto As WorkflowTemplateFullDTO, aComparisonResult As ComparisonResult, aOldWorkflowTemplate As WorkflowTemplateFullDTO)
            ' When no row exists for the new id and version, a row is inserted. Emptying the old
            ' access rights makes the later access right update insert all of them.
            Dim lRndvWfTp = Session.Context.RndvWfTp.FindFast(Session.Context, aWorkflowTemplateDto.ID, aWorkflowTemplateDto.ObjectVersion)
            If lRndvWfTp Is Nothing Then
                aOldWorkflowTemplate.AccessRights = New List(Of AccessRightDTO)

                ' With the same id, a plain insert is done. When the id differs, as with a new
                ' template that got a fresh id, the old DTO is passed so the audit records an edit
                ' based on it.
                If aWorkflowTemplateDto.ID = aOldWorkflowTemplate.ID Then
                    InsertWorkflowTemplate(aWorkflowTemplateDto)
                Else
                    InsertWorkflowTemplate(aWorkflowTemplateDto, Nothing, aOldWorkflowTemplate)
                End If
            Else
                ' For an existing row, the row is mapped to a DTO, only the compared differences
                ' are applied to it, and the result is mapped back. Properties outside the diff
                ' keep their stored values.
                Dim lNewWorkflowTemplate = New WorkflowTemplateFullDTO
                CustomMapper.Map(lRndvWfTp, lNewWorkflowTemplate)
                SetObjectDifferenceOnly(aComparisonResult, lNewWorkflowTemplate)
                CustomMapper.Map(lNewWorkflowTemplate, lRndvWfTp)

                ' An INHERIT_AU of NotSet is stored as Yes. Any other value is kept.
                lRndvWfTp.INHERIT_AU = If(lRndvWfTp.INHERIT_AU = ThreeState.NotSet, ThreeState.Yes, lRndvWfTp.INHERIT_AU)
                lRndvWfTp.WHAT = EnumExtensions.GetDescription(What.WftEdited)

                Session.Context.Entry(lRndvWfTp).CurrentValues.SetValues(lRndvWfTp)
            End If
        End Sub

        ''' <summary>
        ''' Insert the workflow template related db content.
        ''' </summary>
        ''' <param name="aBaseEntityVersion">Optional version of the base entity (used when making a new version)</param>
        Private Sub InsertWorkflowTemplate(aNewWorkflowTemplateDto As WorkflowTemplateFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldWorkflowTemplateDto As WorkflowTemplateFullDTO = Nothing)
            ' The row is built from the DTO, but its status is always set to 1000003, with that
            ' status's ACTIVE and ALLOW_MODIFY flags, whatever status the DTO carries. Single
            ' throws if that status row is missing.
            Dim lRndvWfTp = New RndvWfTp()
            CustomMapper.Map(aNewWorkflowTemplateDto, lRndvWfTp)
            Dim lInitialStatus = (From lSs In Session.Context.RndvSs Where lSs.SS = 1000003 Select lSs).Single()
            lRndvWfTp.ALLOW_MODIFY = lInitialStatus.ALLOW_MODIFY
            lRndvWfTp.ACTIVE = lInitialStatus.ACTIVE
            lRndvWfTp.INHERIT_AU = If(lRndvWfTp.INHERIT_AU = ThreeState.NotSet, ThreeState.Yes, lRndvWfTp.INHERIT_AU)
            lRndvWfTp.SS = 1000003

            ' A missing workflow lifecycle id defaults to 1000006, and a missing workflow
            ' lifecycle version defaults to 1.
            lRndvWfTp.WF_LC = If(lRndvWfTp.WF_LC, 1000006)

            ' The version argument -1 requests the active version of the row's general lifecycle.
            ' That version always overwrites LC_VERSION.
            Dim lLcVersion = VersionValidator.GetActiveVersion(Of RndvLc)(lRndvWfTp.LC, -1)
            Dim lLcWfVersion = If(lRndvWfTp.WF_LC_VERSION, 1)

            lRndvWfTp.LC_VERSION = lLcVersion
            lRndvWfTp.WF_LC_VERSION = lLcWfVersion

            ' The version-change audit description is only built when a base version is given, as
            ' on the CreateNewVersion path.
            If aBaseEntityVersion.HasValue Then
                'Version changes are handled internally 
                Dim lAuditDescriptionProperties As New Dictionary(Of String, Object)
                lAuditDescriptionProperties.Add(EnumExtensions.GetDescription(WhatDescriptionProperties.BaseEntityVersion), aBaseEntityVersion)

                lRndvWfTp.SetAuditWhatDescription(EnumExtensions.GetDescription(What.WftVersionChanged), Session, Nothing, lAuditDescriptionProperties)
            End If

            ' Without an old DTO, WHAT marks an insert. With one, WHAT marks an edit, and the old
            ' DTO is mapped to an entity so the audit description can compare the two.
            If aOldWorkflowTemplateDto Is Nothing Then
                lRndvWfTp.WHAT = EnumExtensions.GetDescription(What.NewLotWftInserted)
            Else
                lRndvWfTp.WHAT = EnumExtensions.GetDescription(What.NewLotWftEdited)

                Dim lRndvOldWfTp As New RndvWfTp
                CustomMapper.Map(aOldWorkflowTemplateDto, lRndvOldWfTp)

                lRndvWfTp.SetAuditWhatDescription(lRndvWfTp.WHAT, Session, lRndvOldWfTp, Nothing)
            End If

            ' The name check runs in a separate session created from the current one. The
            ' comparison ignores case and only looks at rows with other ids, so versions of the
            ' same template may share a short description.
            Using lSuperSession = SessionFactoryLocator.Factory.Create(Session)
                ' Check if there is another object with the same name
                If (From lWt In lSuperSession.Context.RndvWfTp Where lWt.SHORT_DESC.ToLower = lRndvWfTp.SHORT_DESC.ToLower AndAlso lWt.WF_TP <> lRndvWfTp.WF_TP Select lWt).ToList().Any() Then
                    Throw New BusinessException(String.Format(GetTranslatedException("SameObjectShortDesc")))
                End If
            End Using

            ' The row is only added to the context here. Nothing in this method saves it.
            Session.Context.RndvWfTp.AddFast(Session.Context, lRndvWfTp)
        End Sub

        ''' <summary>
        ''' Resets all 'A-F counters' on all info profiles so that infos are run again.
        ''' </summary>
        Private Sub ResetAFCounters(aWorkflowTemplate As WorkflowTemplateFullDTO)
            ' Only the counters on each info profile are cleared. A Nothing list is skipped.
            If aWorkflowTemplate.InfoProfiles IsNot Nothing Then
                For Each infoProfile As WorkflowTemplateInfoProfileFullDTO In aWorkflowTemplate.InfoProfiles
                    infoProfile.LastCount = 0
                    infoProfile.LastScheduled = Nothing
                    infoProfile.LastValue = Nothing
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds an ordered list without duplicates: 1000002 first, then each from and to status
        ''' of the transitions, then the statuses linked to the lifecycle version. For example,
        ''' transitions A to B and B to C with lifecycle statuses C and D give [1000002, A, B, C,
        ''' D]. Value throws when a transition has no from or to status.
        ''' </summary>
        Private Function GetStatusIds(aLifeCycleId As Decimal, aLifeCycleVersion As Decimal, aStatusTransitions As List(Of StatusTransitionDTO)) As List(Of Decimal)
            Dim lStatusIdsUsedInStatusTransitions = New List(Of Decimal) From {1000002}
            For Each lTransition As StatusTransitionDTO In aStatusTransitions
                If Not lStatusIdsUsedInStatusTransitions.Exists(Function(x) x = lTransition.StatusFrom.Value) Then lStatusIdsUsedInStatusTransitions.Add(lTransition.StatusFrom.Value)
                If Not lStatusIdsUsedInStatusTransitions.Exists(Function(x) x = lTransition.StatusTo.Value) Then lStatusIdsUsedInStatusTransitions.Add(lTransition.StatusTo.Value)
            Next

            For Each lSs In Session.Context.RndvLcSs.Where(Function(s) s.LC = aLifeCycleId AndAlso s.VERSION = aLifeCycleVersion).Select(Function(x) x.SS)
                If Not lStatusIdsUsedInStatusTransitions.Exists(Function(x) x = lSs) Then lStatusIdsUsedInStatusTransitions.Add(lSs)
            Next

            Return lStatusIdsUsedInStatusTransitions
        End Function

        ''' <summary>
        ''' Each translation row of the parent version is copied to the current version with the
        ''' same template id, language, short description and description.
        ''' </summary>
        Private Sub AddTranslationsToStandardProperties(aParentID As Decimal?, aParentVersion As Decimal?, aCurrentVersion As Decimal?)

            Dim lOldTranslations = Session.Context.RndvWfTpLang.Where(Function(x) x.WF_TP = aParentID.Value AndAlso x.WF_TP_VERSION = aParentVersion.Value)

            For Each lTranslation In lOldTranslations
                Dim lNewTranslation = New RndvWfTpLang() With {.WF_TP = lTranslation.WF_TP,
                                                               .WF_TP_VERSION = aCurrentVersion.Value,
                                                               .LANG_ID = lTranslation.LANG_ID,
                                                               .SHORT_DESC = lTranslation.SHORT_DESC,
                                                               .DESCRIPTION = lTranslation.DESCRIPTION
                                                               }
                Session.Context.RndvWfTpLang.Add(lNewTranslation)
            Next
        End Sub

        ''' <summary>
        ''' Each helper below is created on first use with this object's Session and then reused for
        ''' the life of the instance, so all child updates go through the same context.
        ''' </summary>
        Private mWorkflowTemplateInfoProfiles As WorkflowTemplateInfoProfiles
        ''' <summary>
        ''' Gets an instance of the WorkflowTemplateInfoProfiles class
        ''' </summary>
        Private ReadOnly Property InfoProfiles As WorkflowTemplateInfoProfiles
            Get
                If mWorkflowTemplateInfoProfiles Is Nothing Then
                    mWorkflowTemplateInfoProfiles = New WorkflowTemplateInfoProfiles(Session)
                End If
                Return mWorkflowTemplateInfoProfiles
            End Get
        End Property

        Private mWorkflowTemplateAttributes As WorkflowTemplateAttributes
        ''' <summary>
        ''' Get an instance of the WorkflowTemplateAttributes class
        ''' </summary>
        Private ReadOnly Property Attributes As WorkflowTemplateAttributes
            Get
                If mWorkflowTemplateAttributes Is Nothing Then
                    mWorkflowTemplateAttributes = New WorkflowTemplateAttributes(Session)
                End If
                Return mWorkflowTemplateAttributes
            End Get
        End Property

        Private mWorkflowTemplateAccessRights As WorkflowTemplateAccessRights
        ''' <summary>
        ''' Gets an instance of the WorkflowTemplateAccessRights class
        ''' </summary>
        Private ReadOnly Property AccessRights As WorkflowTemplateAccessRights
            Get
                If mWorkflowTemplateAccessRights Is Nothing Then
                    mWorkflowTemplateAccessRights = New WorkflowTemplateAccessRights(Session)
                End If
                Return mWorkflowTemplateAccessRights
            End Get
        End Property

        Private mWorkflowTemplateInfoProfileAttributes As WorkflowTemplateInfoProfileAttributes
        ''' <summary>
        ''' Get an instance of the WorkflowTemplateInfoProfileAttributes class
        ''' </summary>
        Private ReadOnly Property WorkflowTemplateInfoProfileAttributes As WorkflowTemplateInfoProfileAttributes
            Get
                If mWorkflowTemplateInfoProfileAttributes Is Nothing Then
                    mWorkflowTemplateInfoProfileAttributes = New WorkflowTemplateInfoProfileAttributes(Session)
                End If
                Return mWorkflowTemplateInfoProfileAttributes
            End Get
        End Property

        ''' <summary>
        ''' The same lazy pattern applies here. GetFull, CreateNewVersion and UpdateWorkflowTemplate
        ''' all reach the lifecycle manager through this one instance.
        ''' </summary>
        Private mLifeCycle As BusinessLayer.EF.LifeCycle.LifeCycle
        ''' <summary>
        ''' Gets an instance of the LifeCycle class
        ''' </summary>
        Private ReadOnly Property LifeCycle As BusinessLayer.EF.LifeCycle.LifeCycle
            Get
                If mLifeCycle Is Nothing Then
                    mLifeCycle = New BusinessLayer.EF.LifeCycle.LifeCycle(Session)
                End If
                Return mLifeCycle
            End Get
        End Property
    End Class

End Namespace
