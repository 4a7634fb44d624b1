' Loads, creates, versions and updates worksheet type records and their child data (info profiles,
' rows, attributes, access rights and translations) through the session's Entity Framework
' context. Child collections are handled by helper objects that are built lazily on the shared
' Session. CreateNewVersion and UpdateWorksheetType pass each helper a new list and an old list,
' so the helper can work out what to add, change or remove. When a new record is written, the
' header row is inserted first and looked up again, and only then are the children saved against
' it. A record that cannot be modified accepts only translation changes, and only when the caller
' has write access.
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.WorksheetType
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace WorksheetType
    Public Class WorksheetType
        Inherits BusinessObject
        Implements IWorksheetType

        ''' <summary>
        ''' Each helper field below starts as Nothing and is filled on first use by its property, so
        ''' one instance per helper is reused for the life of this object.
        ''' </summary>
        Private mWorksheetTypeInfoProfiles As WorksheetTypeInfoProfiles
        Private mWorksheetTypeRows As WorksheetTypeRows
        Private mWorksheetTypeAttributes As WorksheetTypeAttributes
        Private mWorksheetTypeAccessRights As WorksheetTypeAccessRights
        Private mWorksheetTypeInfoProfileAttributes As WorksheetTypeInfoProfileAttributes

        ''' <summary>
        ''' Builds the helper with the same Session as this object, so its changes go into the same
        ''' context as the header changes.
        ''' </summary>
        Private ReadOnly Property InfoProfiles As WorksheetTypeInfoProfiles
            Get
                If mWorksheetTypeInfoProfiles Is Nothing Then
                    mWorksheetTypeInfoProfiles = New WorksheetTypeInfoProfiles(Session)
                End If

                Return mWorksheetTypeInfoProfiles
            End Get
        End Property

        Private ReadOnly Property Rows As WorksheetTypeRows
            Get
                If mWorksheetTypeRows Is Nothing Then
                    mWorksheetTypeRows = New WorksheetTypeRows(Session)
                End If

                Return mWorksheetTypeRows
            End Get
        End Property

        Private ReadOnly Property Attributes As WorksheetTypeAttributes
            Get
                If mWorksheetTypeAttributes Is Nothing Then
                    mWorksheetTypeAttributes = New WorksheetTypeAttributes(Session)
                End If

                Return mWorksheetTypeAttributes
            End Get
        End Property

        Private ReadOnly Property AccessRights As WorksheetTypeAccessRights
            Get
                If mWorksheetTypeAccessRights Is Nothing Then
                    mWorksheetTypeAccessRights = New WorksheetTypeAccessRights(Session)
                End If

                Return mWorksheetTypeAccessRights
            End Get
        End Property

        Private ReadOnly Property WorksheetTypeInfoProfileAttributes As WorksheetTypeInfoProfileAttributes
            Get
                If mWorksheetTypeInfoProfileAttributes Is Nothing Then
                    mWorksheetTypeInfoProfileAttributes = New WorksheetTypeInfoProfileAttributes(Session)
                End If

                Return mWorksheetTypeInfoProfileAttributes
            End Get
        End Property

        Friend Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Returns Nothing when no header matches. Attributes and AccessRights are left as empty
        ''' lists here; CreateNewVersion fills them itself.
        ''' </summary>
        Public Function GetFull(aWorksheetType As Decimal?, aWorksheetTypeVersion As Decimal?) As WorksheetTypeFullDTO Implements IWorksheetType.GetFull
            Dim lWorksheetTypeFullDTO = Mapper.Map(Of WorksheetTypeHeaderDTO, WorksheetTypeFullDTO)(GetHeader(aWorksheetType, aWorksheetTypeVersion))

            If lWorksheetTypeFullDTO IsNot Nothing Then
                lWorksheetTypeFullDTO.Attributes = New List(Of AttributeDTO)
                lWorksheetTypeFullDTO.AccessRights = New List(Of AccessRightDTO)
                ' The children are read with the ID and version resolved by GetHeader. When the
                ' caller passed -1, this is the active version and not -1.
                lWorksheetTypeFullDTO.InfoProfiles = InfoProfiles.GetFullRelations(lWorksheetTypeFullDTO.ID, lWorksheetTypeFullDTO.ObjectVersion)
                lWorksheetTypeFullDTO.Rows = Rows.GetFullRelations(lWorksheetTypeFullDTO.ID, lWorksheetTypeFullDTO.ObjectVersion)
                lWorksheetTypeFullDTO.Translations = MultiLanguage.GetTranslations(lWorksheetTypeFullDTO)
                lWorksheetTypeFullDTO.LocalizableProperties = MultiLanguage.GetProperties(lWorksheetTypeFullDTO)
                ' Passes the stored code mask through the custom function resolver, so callers get
                ' its normalized short description and not the raw stored value.
                lWorksheetTypeFullDTO.WorksheetCodeMask = Session.CustomFunctionResolver.NormalizeCustomFunctionShortDescription(Of Global.RnD.Model.BaseCustomCodeMask)(lWorksheetTypeFullDTO.WorksheetCodeMask)
            End If

            Return lWorksheetTypeFullDTO
        End Function

        Public Function GetHeader(aWorksheetType As Decimal?, aWorksheetTypeVersion As Decimal?) As WorksheetTypeHeaderDTO Implements IWorksheetType.GetHeader
            ' A version of -1 asks for the active version. If TryGetActiveVersion finds none, the
            ' -1 is kept and used in the query below.
            If aWorksheetTypeVersion = -1 Then
                Dim lActiveWt = VersionValidator.TryGetActiveVersion(Of RndvWt)(aWorksheetType.Value, aWorksheetTypeVersion.Value)

                If lActiveWt IsNot Nothing Then
                    aWorksheetTypeVersion = lActiveWt.Version
                End If
            End If

            ' SingleOrDefault gives Nothing when no row has this ID and version, and throws when
            ' more than one row does.
            Return (From lWt In Session.Context.RndvWt
                    Where lWt.WT = aWorksheetType AndAlso lWt.VERSION = aWorksheetTypeVersion).Select(CustomMapper.RndvWt_HeaderDto).SingleOrDefault
        End Function

        ''' <summary>
        ''' Copies an existing version into a new one. It loads the source, inserts the header under
        ''' the next free version number, and then saves every child list as new against the
        ''' inserted record.
        ''' </summary>
        Friend Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As WorksheetTypeFullDTO Implements IWorksheetType.CreateNewVersion
            Dim lWorksheetTypeFullDTO = GetFull(aId, aVersion)

            If lWorksheetTypeFullDTO Is Nothing Then
                Throw New Exception(GetTranslatedException("GetWorksheetType"))
            End If

            ' The lists from GetFull are replaced with data read from the source version, so that
            ' the copied access rights and attributes are present.
            lWorksheetTypeFullDTO.AccessRights = AccessRights.GetHeaders(aId.Value, aVersion.Value)
            lWorksheetTypeFullDTO.Attributes = Attributes.GetHeaders(aId.Value, aVersion.Value)
            lWorksheetTypeFullDTO.Rows = Rows.GetFullRelations(aId.Value, aVersion.Value)
            lWorksheetTypeFullDTO.EffectiveFrom = Nothing
            lWorksheetTypeFullDTO.EffectiveTill = Nothing

            Dim lPreviousWorksheetTypeVersion = lWorksheetTypeFullDTO.ObjectVersion
            ' The previous version is kept so that InsertWorksheetType can record it as the base
            ' version in the audit description.
            lWorksheetTypeFullDTO.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of RndvWt)(aId.Value)

            ' Any next version below 2 is treated as a failure, because a new version always
            ' follows at least version 1.
            If lWorksheetTypeFullDTO.ObjectVersion < 2 Then
                Throw New Exception(GetTranslatedException("GetMaxVersionWorksheetType"))
            End If

            ' Info profile counters from the source version are cleared so that the new version
            ' does not inherit them.
            ResetAFCounters(lWorksheetTypeFullDTO)
            InsertWorksheetType(lWorksheetTypeFullDTO, lPreviousWorksheetTypeVersion)

            ' The header inserted just above is fetched again so that attributes can be attached
            ' to the new entity.
            Dim lRndvWt = Session.Context.RndvWt.FindFast(Session.Context, lWorksheetTypeFullDTO.ID, lWorksheetTypeFullDTO.ObjectVersion)

            ' The old list is empty, so every attribute is saved as new for the copied version.
            ' The same holds for the Update calls below.
            Attributes.Update(lWorksheetTypeFullDTO.Attributes.ToList, New List(Of AttributeDTO), lRndvWt)

            For Each lInfoProfile In lWorksheetTypeFullDTO.InfoProfiles
                ' Only lists that exist but are empty are loaded from the source version. A list
                ' that is Nothing is left as it is.
                If lInfoProfile.Attributes IsNot Nothing AndAlso Not lInfoProfile.Attributes.Any Then
                    lInfoProfile.Attributes = WorksheetTypeInfoProfileAttributes.GetHeaders(lInfoProfile.WT, lInfoProfile.Version, lInfoProfile.IP, lInfoProfile.IP_Version, lInfoProfile.Sequence)
                End If
            Next

            InfoProfiles.Update(lWorksheetTypeFullDTO.InfoProfiles.ToList, New List(Of WorksheetTypeInfoProfileFullDTO), lWorksheetTypeFullDTO.ID, lWorksheetTypeFullDTO.ObjectVersion)
            AccessRights.Update(lWorksheetTypeFullDTO.AccessRights, New List(Of AccessRightDTO), lWorksheetTypeFullDTO.ID, lWorksheetTypeFullDTO.ObjectVersion)
            Rows.Update(lWorksheetTypeFullDTO.Rows.ToList, New List(Of WorksheetTypeRowFullDTO), lWorksheetTypeFullDTO.ID, lWorksheetTypeFullDTO.ObjectVersion)

            ' Example: copying version 3 when the next possible version is 5 gives 5 - 3 = 2, so
            ' the version 3 translations are copied to version 5. When the next version is 4, the
            ' difference is 1 and this step is skipped.
            If lWorksheetTypeFullDTO.ObjectVersion - aVersion > 1 Then
                AddTranslationsToStandardProperties(aId, aVersion, lWorksheetTypeFullDTO.ObjectVersion)
            End If

            Return lWorksheetTypeFullDTO
        End Function

        ''' <summary>
        ''' SingleOrDefault throws when more than one inactive row of this ID has ALLOW_MODIFY equal
        ''' to 2. aId must have a value.
        ''' </summary>
        Friend Function GetEditableVersion(aId As Decimal?) As WorksheetTypeFullDTO Implements IWorksheetType.GetEditableVersion
            Dim lWt = Session.Context.RndvWt.SingleOrDefault(
                Function(x) x.WT = aId.Value AndAlso
                             x.ALLOW_MODIFY = 2 AndAlso
                             x.ACTIVE = NullableBool.False)

            If lWt IsNot Nothing Then
                Dim lWorksheetTypeFullDto = New WorksheetTypeFullDTO

                CustomMapper.Map(lWt, lWorksheetTypeFullDto)

                Return lWorksheetTypeFullDto
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Checks the links of every version of every worksheet type, not just active ones.
        ''' aInfoProfileId must have a value.
        ''' </summary>
        Public Function HasInfoProfileAssigned(aInfoProfileId As Decimal?) As Boolean Implements IWorksheetType.HasInfoProfileAssigned
            Return Session.Context.RndvWtIp.Any(Function(x) x.IP = aInfoProfileId.Value)
        End Function

        ''' <summary>
        ''' Builds an unsaved version 1 DTO filled with defaults taken from lookup tables. Each of
        ''' the lookups below must find a row, because the members of their results are read with no
        ''' Nothing check (WS_LC alone uses ?.).
        ''' </summary>
        Friend Function CreateWorksheetType() As WorksheetTypeFullDTO Implements IWorksheetType.CreateWorksheetType
            Dim lWtDto As New WorksheetTypeFullDTO
            Dim lWt As New RndvWt

            Dim lWtObject = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = 50).
                                            Select(Function(lDef) lDef).FirstOrDefault
            Dim lDefaultLifeCycleObject = Session.Context.RndvObjects.Where(Function(lDefaultLifeCycle) lDefaultLifeCycle.OBJECT = 27).
                                            FirstOrDefault
            ' The starting status is the target of the default lifecycle transition that leaves
            ' status 1000002. Its ACTIVE and ALLOW_MODIFY flags seed the new record.
            Dim lBasicLifeCycle = Session.Context.RndvLcTr.Where(Function(lSs) lSs.LC = lWtObject.DEF_LC AndAlso
                                                                               lSs.SS_FROM = 1000002).
                                            Select(Function(lSs) lSs).
                                            FirstOrDefault
            Dim lWcmSs = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = lBasicLifeCycle.SS_TO).
                            Select(Function(lFlags) lFlags).
                            FirstOrDefault
            Dim lWcmLc = Session.Context.RndvLc.Where(
                                Function(lLifeCycle) lLifeCycle.LC = lWtObject.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True).
                                Select(Function(lLifeCycle) lLifeCycle).
                                FirstOrDefault

            ' base entity
            lWt.WT = SequenceGenerator.GetSequence(Of RndvWt)()
            lWt.ACTIVE = lWcmSs.ACTIVE
            lWt.ALLOW_MODIFY = lWcmSs.ALLOW_MODIFY
            ' The row limits start at MIN_ROWS 1 and MAX_ROWS 0.
            lWt.MIN_ROWS = 1
            lWt.MAX_ROWS = 0
            lWt.WS_LC = lDefaultLifeCycleObject?.DEF_LC

            ' to prevent failure in Permission Manager - GetObjectPermissions function
            ' the object is not saved in database to have proper version 
            lWt.AR = Global.RnD.Common.Enums.AccessRight.Write

            lWt.LC = lWtObject.DEF_LC
            lWt.LC_VERSION = lWcmLc.VERSION
            lWt.LOG_HS = lWtObject.LOG_HS
            lWt.SS = lBasicLifeCycle.SS_TO
            lWt.VERSION = 1
            lWt.INHERIT_AU = ThreeState.Yes

            lWt.WT_TP = NullableBool.True

            CustomMapper.Map(lWt, lWtDto)

            ' The lifecycle name is set after mapping, because the entity carries only the
            ' lifecycle ID and version.
            lWtDto.LifeCycleDescription = lWcmLc.NAME

            Dim lAccessRightsManager As New AccessRight.AccessRightsManager(
                    Session)

            lWtDto.Attributes = New List(Of AttributeDTO)
            ' The initial access rights come from the access rights manager for the worksheet type
            ' object type.
            lWtDto.AccessRights = lAccessRightsManager.GetInitialAccessRights(ObjectType.WorksheetType)

            Return lWtDto
        End Function

        ''' <summary>
        ''' Saves the edited DTO against the old one. A version 1 DTO with ID 0 is first given a new
        ''' ID and inserted. Every other DTO is checked for modify rights before any change is
        ''' written.
        ''' </summary>
        Friend Sub UpdateWorksheetType(aNewWorksheetType As WorksheetTypeFullDTO, aOldWorksheetType As WorksheetTypeFullDTO) Implements IWorksheetType.UpdateWorksheetType
            Dim lIsFirstVersion As Boolean = False

            Dim lCompare = CompareObjectsUtils.GetObjectComparer(GetType(WorksheetTypeFullDTO))

            ' On the first version every old child list is treated as empty, so all children are
            ' inserted. The lIsFirstVersion flag carries this into the Update calls below.
            If aNewWorksheetType.ObjectVersion.Value = 1 AndAlso aNewWorksheetType.ID.Value = 0 Then
                aNewWorksheetType.ID = SequenceGenerator.GetSequence(Of RndvWt)
                ResetAFCounters(aNewWorksheetType)
                lIsFirstVersion = True
            Else
                Dim lCurrentWt = (From lWt In Session.Context.RndvWt
                                  Where lWt.WT = aOldWorksheetType.ID AndAlso lWt.VERSION = aOldWorksheetType.ObjectVersion).
                                    Select(Function(lWt) New HasComputedAllowModify With {.StatusAllowModify = lWt.ALLOW_MODIFY, .AccessRight = lWt.AR}).SingleOrDefault

                ' For a record that cannot be modified, only translations can change. A caller
                ' without write access, or one whose translations did not change, gets
                ' ReadOnlyItem.
                If lCurrentWt IsNot Nothing AndAlso lCurrentWt.AllowModify <> AllowModify.Yes Then
                    If Not lCurrentWt.AccessRight = Global.RnD.Common.Enums.AccessRight.Write Then
                        Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                    End If

                    If Not lCompare.Compare(aNewWorksheetType.Translations, aOldWorksheetType.Translations).Differences.Any Then
                        Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                    End If

                    MultiLanguage.UpdateTranslations(aNewWorksheetType)
                    Return
                End If
            End If

            ' The comparison covers the whole DTO, including the child lists, but the header row
            ' is rewritten only when there is at least one difference.
            Dim lDiff As ComparisonResult = lCompare.Compare(aNewWorksheetType, aOldWorksheetType)

            If lDiff.Differences.Any Then
                ' If the worksheet lifecycle changed, the stored lifecycle version is reset to the
                ' active version of the new lifecycle.
                If lDiff.Differences.Any(Function(x) x.PropertyName.Equals("WorksheetLifeCycle")) Then
                    aNewWorksheetType.WorksheetLifeCycleVersion = VersionValidator.GetActiveVersion(Of RndvLc)(aNewWorksheetType.WorksheetLifeCycle, -1)
                End If

                UpdateWorksheetTypeRecord(aNewWorksheetType, lDiff, aOldWorksheetType)
            End If

            ' On the first version this finds nothing when the header was not queued by
            ' UpdateWorksheetTypeRecord. In that case Attributes.Update receives Nothing as the
            ' entity.
            Dim lRndvWt = Session.Context.RndvWt.FindFast(Session.Context, aNewWorksheetType.ID, aNewWorksheetType.ObjectVersion)

            Attributes.Update(If(aNewWorksheetType.Attributes IsNot Nothing, aNewWorksheetType.Attributes.ToList, New List(Of AttributeDTO)), If(aOldWorksheetType.Attributes IsNot Nothing AndAlso Not lIsFirstVersion, aOldWorksheetType.Attributes.ToList, New List(Of AttributeDTO)), lRndvWt)

            If lIsFirstVersion Then
                ' This runs after attributes are saved and before info profiles are updated, so
                ' that info profiles with empty attribute lists carry their stored attribute
                ' headers into InfoProfiles.Update.
                TryPopulateAttributes(aNewWorksheetType)
            End If

            InfoProfiles.Update(If(aNewWorksheetType.InfoProfiles IsNot Nothing, aNewWorksheetType.InfoProfiles.ToList, New List(Of WorksheetTypeInfoProfileFullDTO)), If(aOldWorksheetType.InfoProfiles IsNot Nothing AndAlso Not lIsFirstVersion, aOldWorksheetType.InfoProfiles.ToList, New List(Of WorksheetTypeInfoProfileFullDTO)), aNewWorksheetType.ID, aNewWorksheetType.ObjectVersion)

            Rows.Update(If(aNewWorksheetType.Rows IsNot Nothing, aNewWorksheetType.Rows.ToList, New List(Of WorksheetTypeRowFullDTO)), If(aOldWorksheetType.Rows IsNot Nothing AndAlso Not lIsFirstVersion, aOldWorksheetType.Rows.ToList, New List(Of WorksheetTypeRowFullDTO)), aNewWorksheetType.ID, aNewWorksheetType.ObjectVersion)

            ' When UpdateWorksheetTypeRecord had to insert the header, it replaced the old access
            ' rights with an empty list, so every new access right is added here.
            AccessRights.Update(If(aNewWorksheetType.AccessRights IsNot Nothing, aNewWorksheetType.AccessRights, New List(Of AccessRightDTO)), If(aOldWorksheetType.AccessRights IsNot Nothing AndAlso Not lIsFirstVersion, aOldWorksheetType.AccessRights, New List(Of AccessRightDTO)), aNewWorksheetType.ID, aNewWorksheetType.ObjectVersion)

            MultiLanguage.UpdateTranslations(aNewWorksheetType)
        End Sub

        ''' <summary>
        ''' Does nothing when the DTO or its info profile list is Nothing. Profiles whose attribute
        ''' list is Nothing are skipped.
        ''' </summary>
        Private Sub TryPopulateAttributes(aWorksheetType As WorksheetTypeFullDTO)
            If aWorksheetType IsNot Nothing AndAlso aWorksheetType.InfoProfiles IsNot Nothing Then
                For Each lInfoProfile In aWorksheetType.InfoProfiles
                    If lInfoProfile.Attributes IsNot Nothing AndAlso Not lInfoProfile.Attributes.Any Then
                        lInfoProfile.Attributes = WorksheetTypeInfoProfileAttributes.GetHeaders(lInfoProfile.WT, lInfoProfile.Version, lInfoProfile.IP, lInfoProfile.IP_Version, lInfoProfile.Sequence)
                    End If
                Next
            End If
        End Sub

        Private Sub UpdateWorksheetTypeRecord(aWorksheetTypeDto As WorksheetTypeFullDTO, aComparisonResult As ComparisonResult, aOldWorksheetType As WorksheetTypeFullDTO)
            ' When no row exists for the new ID and version, the header is inserted. Otherwise the
            ' existing row is updated in place.
            Dim lRndvWt = Session.Context.RndvWt.FindFast(Session.Context, aWorksheetTypeDto.ID, aWorksheetTypeDto.ObjectVersion)

            If lRndvWt Is Nothing Then
                aOldWorksheetType.AccessRights = New List(Of AccessRightDTO)

                ' The same ID means a plain create. A different ID passes the old DTO along, so
                ' that the insert is audited as an update of it.
                If aWorksheetTypeDto.ID = aOldWorksheetType.ID Then
                    InsertWorksheetType(aWorksheetTypeDto)
                Else
                    InsertWorksheetType(aWorksheetTypeDto, Nothing, aOldWorksheetType)
                End If
            Else
                Dim lWorksheetTypeDtoFromDb As New WorksheetTypeFullDTO
                ' The stored row is mapped to a DTO. The comparison result then applies its
                ' differences to that DTO, and the result is mapped back onto the entity.
                CustomMapper.Map(lRndvWt, lWorksheetTypeDtoFromDb)

                aComparisonResult.SetObjectDifferenceOnly(lWorksheetTypeDtoFromDb)
                CustomMapper.Map(lWorksheetTypeDtoFromDb, lRndvWt)
                lRndvWt.WS_LC_VERSION = aWorksheetTypeDto.WorksheetLifeCycleVersion
                ' Undefined flags get the same defaults used on insert: INHERIT_AU becomes Yes and
                ' ALLOW_ANY_IP becomes False.
                lRndvWt.INHERIT_AU = If(lRndvWt.INHERIT_AU = ThreeState.Undefined, ThreeState.Yes, lRndvWt.INHERIT_AU)
                lRndvWt.ALLOW_ANY_IP = If(lRndvWt.ALLOW_ANY_IP = NullableBool.Undefined, NullableBool.False, lRndvWt.ALLOW_ANY_IP)
                lRndvWt.WHAT = What.ModifyWtRecord.ToString()

                Session.Context.Entry(lRndvWt).CurrentValues.SetValues(lRndvWt)
            End If
        End Sub

        ''' <summary>
        ''' Adds a new header row. Before it does, it rejects any short description that is already
        ''' used by a different worksheet type ID.
        ''' </summary>
        Private Sub InsertWorksheetType(aNewWorksheetTypeDto As WorksheetTypeFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldWorksheetTypeDto As WorksheetTypeFullDTO = Nothing)
            Dim lRndvWt As New RndvWt
            CustomMapper.Map(aNewWorksheetTypeDto, lRndvWt)

            ' The duplicate check runs in a separate session created from the current one, and it
            ' is disposed as soon as the check ends.
            Using lNewSession = SessionFactoryLocator.Factory.Create(Session)
                ' The comparison ignores case, and rows with the same WT are excluded, so other
                ' versions of this worksheet type do not count as duplicates.
                If (From lWt In lNewSession.Context.RndvWt
                    Where lWt.SHORT_DESC.ToLower = lRndvWt.SHORT_DESC.ToLower AndAlso
                            lWt.WT <> lRndvWt.WT
                    Select lWt).ToList.Any Then

                    Throw New BusinessException(String.Format(Me.GetTranslatedException("SameObjectShortDesc")))
                End If
            End Using

            ' Single throws unless exactly one status row with this ID exists.
            Dim lLifeCyclesStandard As RndvSs = Session.Context.RndvSs.Where(Function(lSs) lSs.SS = 1000003).Select(Function(lSs) lSs).Single

            ' Force entity to be editable
            lRndvWt.ALLOW_MODIFY = lLifeCyclesStandard.ALLOW_MODIFY
            lRndvWt.ACTIVE = lLifeCyclesStandard.ACTIVE
            lRndvWt.INHERIT_AU = If(lRndvWt.INHERIT_AU = ThreeState.Undefined, ThreeState.Yes, lRndvWt.INHERIT_AU)
            lRndvWt.ALLOW_ANY_IP = If(lRndvWt.ALLOW_ANY_IP = NullableBool.Undefined, NullableBool.False, lRndvWt.ALLOW_ANY_IP)
            lRndvWt.SS = 1000003
            ' A WS_LC of Nothing falls back to lifecycle 1000006.
            lRndvWt.WS_LC = If(lRndvWt.WS_LC, 1000006)
            ' Passing -1 asks for the active version of each lifecycle. Both stored lifecycle
            ' versions are set from these results, whatever the DTO held.
            Dim lWsLcVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lRndvWt.LC, -1)
            Dim lWcmLcVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lRndvWt.WS_LC, -1)

            lRndvWt.LC_VERSION = lWsLcVersion
            lRndvWt.WS_LC_VERSION = lWcmLcVersion

            ' Only CreateNewVersion passes a base version. The audit description then records the
            ' version the copy came from.
            If aBaseEntityVersion.HasValue Then
                lRndvWt.SetAuditWhatDescription(What.CreateNewWtVersion.GetDescription, Session, Nothing,
                    New Dictionary(Of String, Object) From
                            {
                                {
                                    WhatDescriptionProperties.BaseEntityVersion.GetDescription(),
                                    aBaseEntityVersion
                                }
                            })
            End If

            If aOldWorksheetTypeDto Is Nothing Then
                lRndvWt.WHAT = What.CreateWtRecord.GetDescription
            Else
                lRndvWt.WHAT = What.UpdateWtRecord.GetDescription
                Dim lOldRndvWt As New RndvWt
                CustomMapper.Map(aOldWorksheetTypeDto, lOldRndvWt)

                lRndvWt.SetAuditWhatDescription(lRndvWt.WHAT, Session, lOldRndvWt, Nothing)
            End If

            Session.Context.RndvWt.AddFast(Session.Context, lRndvWt)
        End Sub

        ''' <summary>
        ''' Clears the info profile counters: LastCount becomes 0, and LastScheduled and LastValue
        ''' become Nothing. A profile list of Nothing is skipped.
        ''' </summary>
        Private Sub ResetAFCounters(aWorksheetType As WorksheetTypeFullDTO)
            If aWorksheetType.InfoProfiles IsNot Nothing Then
                For Each lInfoProfile In aWorksheetType.InfoProfiles
                    lInfoProfile.LastCount = 0
                    lInfoProfile.LastScheduled = Nothing
                    lInfoProfile.LastValue = Nothing
                Next
            End If
        End Sub

        ''' <summary>
        ''' Copies every language row of the parent version to the current version, keeping the same
        ''' WT, language, short description and description. The new rows are only added to the
        ''' context here.
        ''' </summary>
        Private Sub AddTranslationsToStandardProperties(aParentID As Decimal?, aParentVersion As Decimal?,
                                                        aCurrentVersion As Decimal?)
            For Each lTranslation In Session.Context.RndvWtLang.Where(Function(x) x.WT = aParentID.Value AndAlso
                                                                                  x.VERSION = aParentVersion.Value)
                Dim lNewTranslation As New RndvWtLang() With
                        {
                            .WT = lTranslation.WT,
                            .VERSION = aCurrentVersion.Value,
                            .LANG_ID = lTranslation.LANG_ID,
                            .SHORT_DESC = lTranslation.SHORT_DESC,
                            .DESCRIPTION = lTranslation.DESCRIPTION
                        }

                Session.Context.RndvWtLang.Add(lNewTranslation)
            Next
        End Sub
    End Class
End Namespace
