' Reads, creates, versions and saves sample types and their linked data. Header and full DTOs are
' read from the RndvSt set on the session context. Child data (attributes, locations, sub-samples,
' parameter and info profiles, access rights, SOP document and translations) is handled by helper
' objects. Each helper is created on first use with the same Session, so all work shares one
' context. Writes follow a fixed order: the main sample type row is added or updated first, then
' looked up again with FindFast, and only then are the child collections updated against it. A
' version argument of -1 stands for the active version.
#Region "Imports"

Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Common.CustomMapper
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.ObjectPlanner
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

#End Region ' Imports

Namespace SampleType

    Partial Public Class SampleType
        Inherits Base.BusinessObject

        Implements RnD.BusinessLayer.Interfaces.SampleType.ISampleType


        ''' <summary>
        ''' Every lazily created helper below is built with this same session, so all reads and
        ''' writes in the class go through one context.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub


        ''' <summary>
        ''' Returns Nothing when no row matches the id and version. SingleOrDefault throws if the
        ''' view holds more than one row for that pair. Child collections are filled only when the
        ''' row exists.
        ''' </summary>
        Public Function GetFull(aSampleTypeId As Decimal, aSampleTypeVersion As Decimal) As SampleTypeFullDTO Implements RnD.BusinessLayer.Interfaces.SampleType.ISampleType.GetFull
            Dim lSampleType As SampleTypeFullDTO = Session.Context.RndvSt.
                Where(Function(lSt) lSt.ST = aSampleTypeId AndAlso lSt.VERSION = aSampleTypeVersion).
                Select(RndvSt_Dto).
                SingleOrDefault()

            If lSampleType IsNot Nothing Then
                ' Attributes and access rights start as empty lists here instead of being loaded;
                ' CreateNewVersion loads them itself through the header calls.
                lSampleType.Attributes = New List(Of AttributeDTO)
                lSampleType.AccessRights = New List(Of AccessRightDTO)
                lSampleType.LocationTypes = Locations.GetSampleTypeLocations(aSampleTypeId, aSampleTypeVersion)
                lSampleType.ParameterProfiles = ParameterProfiles.GetFullRelations(aSampleTypeId, aSampleTypeVersion)
                ' Info profiles and sub-samples are keyed by the DTO's own ID and ObjectVersion,
                ' which the projection fills from the same row selected by the arguments.
                lSampleType.InfoProfiles = InfoProfiles.GetFullRelations(lSampleType.ID, lSampleType.ObjectVersion)
                lSampleType.SubSamples = SubSamples.GetFullRelations(lSampleType.ID, lSampleType.ObjectVersion)
                lSampleType.Translations = MultiLanguage.GetTranslations(lSampleType)
                lSampleType.LocalizableProperties = MultiLanguage.GetProperties(lSampleType)
                lSampleType.AssignedDocument = SopDocumentAssigner.GetSOPDocument(aSampleTypeId, aSampleTypeVersion)
                ' The mask read from the record is passed through the custom function resolver's
                ' short-description normalisation before the DTO is returned.
                lSampleType.SampleCodeMask = Session.CustomFunctionResolver.NormalizeCustomFunctionShortDescription(Of BaseCustomCodeMask)(lSampleType.SampleCodeMask)
            End If

            Return lSampleType
        End Function

        ''' <summary>
        ''' Looks up a header by id. With aVersion = -1 the active version is resolved first. For
        ''' example, if TryGetActiveVersion reports version 3, the row ST = aId, VERSION = 3 is
        ''' read. If there is no active version, aVersion stays -1 and the second query searches for
        ''' version -1 as a literal value.
        ''' </summary>
        Public Function GetHeader(aId As Decimal, aVersion As Decimal) As SampleTypeHeaderDTO Implements RnD.BusinessLayer.Interfaces.SampleType.ISampleType.GetHeader
            Dim lSampleType As SampleTypeRecord
            'if aVersion equals to -1, try to fetch the latest active version
            If aVersion = -1 Then
                ' This first row only proves that the id exists and supplies its ST for the
                ' active-version lookup; whichever version it belongs to does not matter.
                lSampleType = Me.Session.Context.RndvSt.FirstOrDefault(Function(x) x.ST = aId)
                If lSampleType IsNot Nothing Then
                    Dim lActiveVersion = VersionValidator.TryGetActiveVersion(Of SampleTypeRecord)(lSampleType.ST, aVersion)
                    If Not lActiveVersion Is Nothing Then
                        aVersion = lActiveVersion.Version
                    End If
                End If
            End If
            ' FirstOrDefault takes the first match without checking for duplicates. No match gives
            ' a Nothing result, not an exception.
            lSampleType = Me.Session.Context.RndvSt.FirstOrDefault(Function(x) x.ST = aId AndAlso x.VERSION = aVersion)

            Dim lResult As SampleTypeHeaderDTO
            If lSampleType IsNot Nothing Then
                Dim lHeader = New SampleTypeHeaderDTO()
                CustomMapper.Map(lSampleType, lHeader)
                lResult = lHeader
            Else
                lResult = Nothing
            End If
            Return lResult
        End Function

        ''' <summary>
        ''' Same as the id overload, but the row is found by exact short description. The active
        ''' version is resolved from the ST of the first row that has that description.
        ''' </summary>
        Public Function GetHeader(aSampleTypeShortDescription As String, aSampleTypeVersion As Decimal) As SampleTypeHeaderDTO Implements RnD.BusinessLayer.Interfaces.SampleType.ISampleType.GetHeader
            Dim lSampleType As SampleTypeRecord
            'if aVersion equals to -1, try to fetch the latest active version
            If aSampleTypeVersion = -1 Then
                lSampleType = Me.Session.Context.RndvSt.FirstOrDefault(Function(x) x.SHORT_DESC = aSampleTypeShortDescription)
                If lSampleType IsNot Nothing Then
                    Dim lActiveVersion = VersionValidator.TryGetActiveVersion(Of SampleTypeRecord)(lSampleType.ST, aSampleTypeVersion)
                    If Not lActiveVersion Is Nothing Then
                        aSampleTypeVersion = lActiveVersion.Version
                    End If
                End If
            End If
            lSampleType = Me.Session.Context.RndvSt.
                FirstOrDefault(Function(x) x.SHORT_DESC = aSampleTypeShortDescription AndAlso x.VERSION = aSampleTypeVersion)

            Dim lResult As SampleTypeHeaderDTO
            If lSampleType IsNot Nothing Then
                Dim lHeader = New SampleTypeHeaderDTO()
                CustomMapper.Map(lSampleType, lHeader)
                lResult = lHeader
            Else
                lResult = Nothing
            End If
            Return lResult
        End Function

        ''' <summary>
        ''' Copies an existing version into the next free version number of the same id. The source
        ''' is loaded with GetFull and its missing parts are completed. The record is inserted, then
        ''' every child collection is written by calling Update with the copied data as the new list
        ''' and an empty old list, so each item is added for the new version.
        ''' </summary>
        Friend Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As SampleTypeFullDTO Implements RnD.BusinessLayer.Interfaces.SampleType.ISampleType.CreateNewVersion
            Dim lCurrentSampleType = GetFull(aId, aVersion)

            If lCurrentSampleType Is Nothing Then
                ' A missing source version stops the copy before anything is written.
                Throw New Exception(GetTranslatedException("GetSampleType"))
            End If

            ' GetFull left access rights and attributes empty, so they are loaded as headers here;
            ' these are the lists that the Update calls below duplicate.
            lCurrentSampleType.AccessRights = AccessRights.GetHeaders(aId, aVersion)
            lCurrentSampleType.Attributes = Attributes.GetHeaders(aId, aVersion)
            lCurrentSampleType.LocationTypes = Locations.GetSampleTypeLocations(aId, aVersion)
            ' The copy gets no effective period of its own; both dates are cleared.
            lCurrentSampleType.EffectiveFrom = Nothing
            lCurrentSampleType.EffectiveTill = Nothing

            ' The source version is kept before ObjectVersion is overwritten. It is passed to
            ' InsertSampleType, which records it as BaseEntityVersion in the audit description.
            Dim lBaseEntityVersion As Decimal? = lCurrentSampleType.ObjectVersion
            lCurrentSampleType.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of SampleTypeRecord)(aId)
            ' Any next version below 2 is treated as failure, and nothing is inserted.
            If lCurrentSampleType.ObjectVersion < 2 Then
                Throw New Exception(GetTranslatedException("GetMaxVersionSampleType"))
            End If
            ' The row has to be added before FindFast, because lRndvst must be the new version's
            ' row for Attributes.Update to link to.
            InsertSampleType(lCurrentSampleType, lBaseEntityVersion)

            Dim lRndvst = Session.Context.RndvSt.FindFast(Session.Context, lCurrentSampleType.ID, lCurrentSampleType.ObjectVersion)

            'Duplicate Attributes
            Attributes.Update(lCurrentSampleType.Attributes.ToList(), New List(Of AttributeDTO), lRndvst)
            ' With an empty old list, each location of the source becomes a new link for the new
            ' id and version.
            Locations.Update(lCurrentSampleType.LocationTypes.ToList(), New List(Of LocationTypeDTO), lCurrentSampleType.ObjectType, lCurrentSampleType.ID, lCurrentSampleType.ObjectVersion)

            ' Profiles whose attribute list exists but is empty get their stored attribute
            ' headers, so the copy carries them; lists that are Nothing are left alone.
            For Each lProfile In lCurrentSampleType.ParameterProfiles
                If lProfile.Attributes IsNot Nothing AndAlso lProfile.Attributes.Any = False Then
                    lProfile.Attributes = SampleTypeParameterProfileAttributes.GetHeaders(lProfile)
                End If
            Next
            For Each lProfile In lCurrentSampleType.InfoProfiles
                If lProfile.Attributes IsNot Nothing AndAlso lProfile.Attributes.Any = False Then
                    lProfile.Attributes = SampleTypeInfoProfileAttributes.GetHeaders(lProfile.ST, lProfile.Version, lProfile.IP, lProfile.IP_Version, lProfile.Sequence)
                End If
            Next

            ' Each Update receives an empty old list, so every profile, sub-sample and access
            ' right of the source is inserted under the new version.
            ParameterProfiles.Update(lCurrentSampleType.ParameterProfiles.ToList(), New List(Of SampleTypeParameterProfileFullDTO), lCurrentSampleType.ID, lCurrentSampleType.ObjectVersion)
            InfoProfiles.Update(lCurrentSampleType.InfoProfiles.ToList(), New List(Of SampleTypeInfoProfileFullDTO), lCurrentSampleType.ID, lCurrentSampleType.ObjectVersion)
            SopDocumentAssigner.UpdateSOPDocument(lCurrentSampleType.ID.Value, lCurrentSampleType.ObjectVersion.Value, lCurrentSampleType.AssignedDocument)
            SubSamples.Update(lCurrentSampleType.SubSamples.ToList(), New List(Of SampleTypeSampleTypeFullDTO), lCurrentSampleType.ID, lCurrentSampleType.ObjectVersion)
            AccessRights.Update(lCurrentSampleType.AccessRights, New List(Of AccessRightDTO), lCurrentSampleType.ID, lCurrentSampleType.ObjectVersion)

            'add translations for standard properties
            If (lCurrentSampleType.ObjectVersion - aVersion) > 1 Then
                ' Translations are copied only when the new version is more than one above the
                ' source. Source 2 with next version 3 gives 1, so nothing is copied; source 2
                ' with next version 5 gives 3, so the rows of version 2 are copied to version 5.
                AddTranslationsToStandardProperties(aId, aVersion, lCurrentSampleType.ObjectVersion)
            End If

            Return lCurrentSampleType
        End Function

        ''' <summary>
        ''' Finds the single version of the id that is modifiable and not active. aId must have a
        ''' value. More than one such version makes SingleOrDefault throw. Only the record fields
        ''' are mapped; no child collections are loaded.
        ''' </summary>
        Friend Function GetEditableVersion(aId As Decimal?) As SampleTypeFullDTO Implements RnD.BusinessLayer.Interfaces.SampleType.ISampleType.GetEditableVersion
            Dim lSampleType = Session.Context.RndvSt.SingleOrDefault(Function(x) x.ST = aId.Value AndAlso
                                                                        x.ALLOW_MODIFY = AllowModify.Yes AndAlso
                                                                        x.ACTIVE = NullableBool.False)

            Dim lResult As SampleTypeFullDTO
            If lSampleType IsNot Nothing Then
                Dim lFull = New SampleTypeFullDTO()
                CustomMapper.Map(lSampleType, lFull)
                lResult = lFull
            Else
                lResult = Nothing
            End If
            Return lResult
        End Function

        ''' <summary>
        ''' Returns the sub-sample links of one version ordered by SEQ, each converted by the
        ''' compiled projection; an empty list when there are none.
        ''' </summary>
        Public Function GetSampleTypeSubSamples(aSampleTypeId As Decimal, aVersion As Decimal) As List(Of SampleTypeSampleTypeFullDTO) Implements RnD.BusinessLayer.Interfaces.SampleType.ISampleType.GetSampleTypeSubSamples
            Dim result As New List(Of SampleTypeSampleTypeFullDTO)

            Dim lList As List(Of RndvStSt) = (From lSt As RndvStSt In Session.Context.RndvStSt
                                              Where lSt.ST = aSampleTypeId AndAlso lSt.VERSION = aVersion
                                              Order By lSt.SEQ
                                              Select lSt).ToList()


            For Each dc As RndvStSt In lList
                Dim newParameter As SampleTypeSampleTypeFullDTO = RndvStSt_FullDtoCompiled(dc)
                result.Add(newParameter)
            Next

            Return result
        End Function

        ''' <summary>
        ''' Saves an edited sample type by comparing it with its previous state. Version 1 with ID 0
        ''' marks a new sample type. It gets an ID and reset profile counters, and every child list
        ''' is then treated as all new because the old lists are replaced by empty ones. For an
        ''' existing version, read-only rows accept only translation changes. The main record is
        ''' written only when the DTOs differ; the child collections, SOP document and translations
        ''' are processed after it.
        ''' </summary>
        Friend Sub UpdateSampleType(aNewSampleType As SampleTypeFullDTO, aOldSampleType As SampleTypeFullDTO) Implements RnD.BusinessLayer.Interfaces.SampleType.ISampleType.UpdateSampleType

            Dim newSampleTypeCreated = False
            Dim compare As CompareLogic

            compare = CompareObjectsUtils.GetObjectComparer(GetType(SampleTypeFullDTO))

            If aNewSampleType.ObjectVersion.Value = 1 AndAlso aNewSampleType.ID.Value = 0 Then
                ' The new ID must be assigned before any child Update call, since all of them are
                ' keyed by aNewSampleType.ID.
                aNewSampleType.ID = SequenceGenerator.GetSequence(Of SampleTypeRecord)()
                ResetAFCounters(aNewSampleType)
                newSampleTypeCreated = True
            Else
                ' Only the allow-modify status and access right of the old version are read, to
                ' decide whether it may be edited.
                Dim lSampleType = Session.Context.RndvSt.Where(Function(lSt) lSt.ST = aOldSampleType.ID AndAlso lSt.VERSION = aOldSampleType.ObjectVersion).
                                           Select(Function(lSt) New HasComputedAllowModify With {.StatusAllowModify = lSt.ALLOW_MODIFY,
                                                                                                .AccessRight = lSt.AR}).SingleOrDefault()

                ' When the old row is not found, the check is skipped and the update goes ahead. A
                ' non-modifiable row with FullControl may still change translations: if they
                ' differ, only they are saved and the method returns. If they do not differ, or
                ' without FullControl, ReadOnlyItem is thrown.
                If lSampleType IsNot Nothing AndAlso lSampleType.AllowModify <> AllowModify.Yes Then
                    If lSampleType.AccessRight = RnD.Common.Enums.AccessRight.FullControl Then
                        If compare.Compare(aNewSampleType.Translations, aOldSampleType.Translations).Differences.Any() Then
                            MultiLanguage.UpdateTranslations(aNewSampleType)
                            Exit Sub
                        End If
                        Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                    Else
                        Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                    End If
                End If
            End If

            ' The comparer is built for SampleTypeFullDTO; any difference it reports causes the
            ' main record to be rewritten.
            Dim res As ComparisonResult = compare.Compare(aNewSampleType, aOldSampleType)

            If res.Differences.Any() Then

                Dim lPropertyName As String = "SampleLifeCycleID"
                ' A changed life cycle id also takes that life cycle's active version, so the id
                ' and version stay consistent.
                If res.Differences.Any(Function(x As Difference) As Boolean
                                           Return x.PropertyName.Equals(lPropertyName)
                                       End Function) Then
                    Dim lifeCycleActiveVersion = VersionValidator.GetActiveVersion(Of RndvLc)(aNewSampleType.SampleLifeCycleID, -1)
                    aNewSampleType.SampleLifeCycleVersion = lifeCycleActiveVersion
                End If

                'general data updated
                UpdateOrAddSampleTypeRecord(aNewSampleType, aOldSampleType)
            End If

            ' The row is read after UpdateOrAddSampleTypeRecord, so it reflects any inserted
            ' version as well as the updated fields.
            Dim lRndvst = Session.Context.RndvSt.FindFast(Session.Context,
                                                          aNewSampleType.ID,
                                                          aNewSampleType.ObjectVersion)

            ' A Nothing new list counts as empty, which lets Update remove the old items. For a
            ' newly created sample type the old list is forced empty, so every item is added.
            Attributes.Update(If(aNewSampleType.Attributes IsNot Nothing, aNewSampleType.Attributes.ToList(), New List(Of AttributeDTO)),
                      If(aOldSampleType.Attributes IsNot Nothing AndAlso newSampleTypeCreated = False, aOldSampleType.Attributes.ToList(), New List(Of AttributeDTO)), lRndvst)

            Locations.Update(If(aNewSampleType.LocationTypes IsNot Nothing, aNewSampleType.LocationTypes.ToList(), New List(Of LocationTypeDTO)),
                      If(aOldSampleType.LocationTypes IsNot Nothing AndAlso newSampleTypeCreated = False, aOldSampleType.LocationTypes.ToList(), New List(Of LocationTypeDTO)), aNewSampleType.ObjectType, aNewSampleType.ID, aNewSampleType.ObjectVersion)

            SubSamples.Update(If(aNewSampleType.SubSamples IsNot Nothing, aNewSampleType.SubSamples.ToList(), New List(Of SampleTypeSampleTypeFullDTO)),
                      If(aOldSampleType.SubSamples IsNot Nothing AndAlso newSampleTypeCreated = False, aOldSampleType.SubSamples.ToList(), New List(Of SampleTypeSampleTypeFullDTO)), aNewSampleType.ID, aNewSampleType.ObjectVersion)


            ' If the context is unchanged, the profiles are validated against it. If it changed,
            ' the profiles are cleared, so the later ParameterProfiles.Update removes every old
            ' profile.
            If aNewSampleType.SampleTypeContext.Equals(aOldSampleType.SampleTypeContext) Then
                ParameterProfiles.ValidateParameterProfiles(aNewSampleType.SampleTypeContext, If(aNewSampleType.ParameterProfiles IsNot Nothing, aNewSampleType.ParameterProfiles.ToList(), New List(Of SampleTypeParameterProfileFullDTO)))
            Else
                aNewSampleType.ParameterProfiles = Enumerable.Empty(Of SampleTypeParameterProfileFullDTO)
            End If

            ' Filling empty profile attribute lists only for new sample types means the Update
            ' below writes their stored attributes along with them.
            If newSampleTypeCreated Then
                TryPopulateAttributes(aNewSampleType)
            End If
            ParameterProfiles.Update(If(aNewSampleType.ParameterProfiles IsNot Nothing, aNewSampleType.ParameterProfiles.ToList(), New List(Of SampleTypeParameterProfileFullDTO)),
                      If(aOldSampleType.ParameterProfiles IsNot Nothing AndAlso newSampleTypeCreated = False, aOldSampleType.ParameterProfiles.ToList(), New List(Of SampleTypeParameterProfileFullDTO)), aNewSampleType.ID, aNewSampleType.ObjectVersion)
            InfoProfiles.Update(If(aNewSampleType.InfoProfiles IsNot Nothing, aNewSampleType.InfoProfiles.ToList(), New List(Of SampleTypeInfoProfileFullDTO)),
                      If(aOldSampleType.InfoProfiles IsNot Nothing AndAlso newSampleTypeCreated = False, aOldSampleType.InfoProfiles.ToList(), New List(Of SampleTypeInfoProfileFullDTO)), aNewSampleType.ID, aNewSampleType.ObjectVersion)
            AccessRights.Update(If(aNewSampleType.AccessRights IsNot Nothing, aNewSampleType.AccessRights, New List(Of AccessRightDTO)),
                      If(aOldSampleType.AccessRights IsNot Nothing AndAlso newSampleTypeCreated = False, aOldSampleType.AccessRights, New List(Of AccessRightDTO)), aNewSampleType.ID, aNewSampleType.ObjectVersion)

            ' The currently stored SOP link of this id and version decides whether the assignment
            ' below must be rewritten.
            Dim lRndvStDoc As RndvStDc = Session.Context.RndvStDc.FirstOrDefault(Function(x) x.ST = aNewSampleType.ID.Value AndAlso
                                                                                     x.VERSION = aNewSampleType.ObjectVersion.Value)

            'skip if nothing is changed - DB trigger should not track changes on the statup
            If newSampleTypeCreated OrElse aNewSampleType.AssignedDocument Is Nothing OrElse
                 lRndvStDoc Is Nothing OrElse lRndvStDoc.DC <> aNewSampleType.AssignedDocument.ID Then
                'this code assign new SOP document
                SopDocumentAssigner.UpdateSOPDocument(aNewSampleType.ID.Value, aNewSampleType.ObjectVersion.Value, aNewSampleType.AssignedDocument)
            End If

            ' Translations are saved on every path that gets this far, even when nothing else
            ' changed.
            MultiLanguage.UpdateTranslations(aNewSampleType)
        End Sub


        ''' <summary>
        ''' For each parameter and info profile whose attribute list exists but is empty, loads the
        ''' stored attribute headers; lists that are Nothing are kept.
        ''' </summary>
        Private Sub TryPopulateAttributes(aSampleType As SampleTypeFullDTO)
            If aSampleType IsNot Nothing Then

                'populate PP and IP (to the app server) only after they were assigned (after NEW ST was created)

                'PP
                For Each lProfile In aSampleType.ParameterProfiles
                    If lProfile.Attributes IsNot Nothing AndAlso lProfile.Attributes.Any = False Then
                        lProfile.Attributes = SampleTypeParameterProfileAttributes.GetHeaders(lProfile)
                    End If
                Next

                'IP
                For Each lProfile In aSampleType.InfoProfiles
                    If lProfile.Attributes IsNot Nothing AndAlso lProfile.Attributes.Any = False Then
                        lProfile.Attributes = SampleTypeInfoProfileAttributes.GetHeaders(lProfile.ST, lProfile.Version, lProfile.IP, lProfile.IP_Version, lProfile.Sequence)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Looks up the record by id and version, lets the object planner set the last-scheduled
        ''' value using the record's access right, and marks the row's WHAT. The change is only made
        ''' on the tracked record; no save happens here.
        ''' </summary>
        Friend Sub UpdateLastScheduled(aSampleTypeId As Decimal, aSampleTypeVersion As Decimal, aLastScheduled As DateTimeOffset?) Implements RnD.BusinessLayer.Interfaces.SampleType.ISampleType.UpdateLastScheduled
            Dim lDTO As SampleTypeRecord = Me.Session.Context.RndvSt.FindFast(Session.Context, aSampleTypeId, aSampleTypeVersion)

            ObjectPlanner.UpdateLastScheduled(Of ISampleType, SampleTypeFullDTO)(lDTO, aLastScheduled, lDTO.AR)
            lDTO.WHAT = What.ObjectLastScheduledUpdated.ToString()
        End Sub

        ''' <summary>
        ''' Builds an unsaved DTO for a new sample type from configured defaults. The defaults come
        ''' from the object row of the SampleType type: the default life cycle, its transition out
        ''' of the fixed status 1000002, the target status's flags and the life cycle's active
        ''' version. A new ID comes from the sequence and the version is 1. Nothing is added to the
        ''' context.
        ''' </summary>
        Friend Function CreateSampleType() As SampleTypeFullDTO Implements RnD.BusinessLayer.Interfaces.SampleType.ISampleType.CreateSampleType

            Dim lDefaultSampleTypeFullDTO = New SampleTypeFullDTO()
            Dim lDefaultSampleTypeDTO = New SampleTypeRecord

            Dim lDefaultSampleType = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = ObjectType.SampleType).
                Select(Function(lDef) lDef).
                FirstOrDefault()

            Dim lLifeCycleDefaults = Session.Context.RndvObjects.
                Where(Function(lDefaultLifeCycle) lDefaultLifeCycle.OBJECT = ObjectType.LifeCycle).FirstOrDefault()

            ' The transition leaving status 1000002 inside the default life cycle supplies SS_TO,
            ' which becomes the initial status.
            Dim lDefaultSubsample = Session.Context.RndvLcTr.
                Where(Function(lSs) lSs.LC = lDefaultSampleType.DEF_LC AndAlso lSs.SS_FROM = 1000002).
                Select(Function(lSs) lSs).FirstOrDefault()

            Dim lDefaultSampleStatus = Session.Context.RndvSs.
                Where(Function(lFlags) lFlags.SS = lDefaultSubsample.SS_TO).
                Select(Function(lFlags) lFlags).FirstOrDefault()

            Dim lDefaultLifeCycleDTO = Session.Context.RndvLc.
                Where(Function(lLifeCycle) lLifeCycle.LC = lDefaultSampleType.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True).
                Select(Function(lLifeCycle) lLifeCycle).FirstOrDefault()


            ' ACTIVE and ALLOW_MODIFY come from that initial status, not from fixed values.
            lDefaultSampleTypeDTO.ACTIVE = lDefaultSampleStatus.ACTIVE
            lDefaultSampleTypeDTO.AR = RnD.Common.Enums.AccessRight.FullControl
            lDefaultSampleTypeDTO.ALLOW_MODIFY = lDefaultSampleStatus.ALLOW_MODIFY
            lDefaultSampleTypeDTO.LC = lDefaultSampleType.DEF_LC
            lDefaultSampleTypeDTO.LC_VERSION = lDefaultLifeCycleDTO.VERSION
            lDefaultSampleTypeDTO.LOG_HS = lDefaultSampleType.LOG_HS
            lDefaultSampleTypeDTO.SS = lDefaultSubsample.SS_TO
            lDefaultSampleTypeDTO.INHERIT_AU = ThreeState.Yes
            ' SC_LC is taken from the life cycle object defaults and stays Nothing when no such
            ' defaults row exists.
            lDefaultSampleTypeDTO.SC_LC = If(lLifeCycleDefaults Is Nothing, Nothing, lLifeCycleDefaults.DEF_LC)
            lDefaultSampleTypeDTO.ST = SequenceGenerator.GetSequence(Of SampleTypeRecord)()
            lDefaultSampleTypeDTO.VERSION = 1

            CustomMapper.Map(lDefaultSampleTypeDTO, lDefaultSampleTypeFullDTO)

            Dim lAccessRightsManager = New AccessRightsManager(Session)
            lDefaultSampleTypeFullDTO.LifeCycleDescription = lDefaultLifeCycleDTO.NAME
            ' Access rights start from the initial rights defined for the SampleType type;
            ' attributes and locations start as empty lists rather than Nothing.
            lDefaultSampleTypeFullDTO.AccessRights = lAccessRightsManager.GetInitialAccessRights(ObjectType.SampleType)
            lDefaultSampleTypeFullDTO.Attributes = New List(Of AttributeDTO)
            lDefaultSampleTypeFullDTO.LocationTypes = New List(Of LocationTypeDTO)

            Return lDefaultSampleTypeFullDTO
        End Function


        ''' <summary>
        ''' True when any sample type, in any version, links to the info profile. aInfoProfileId
        ''' must have a value.
        ''' </summary>
        Public Function HasInfoProfileAssigned(aInfoProfileId As Decimal?) As Boolean Implements RnD.BusinessLayer.Interfaces.SampleType.ISampleType.HasInfoProfileAssigned
            Return Session.Context.RndvStIp.Any(Function(x) x.IP = aInfoProfileId.Value)
        End Function


        ''' <summary>
        ''' Writes the main record. If no row exists for the new id and version, one is inserted;
        ''' otherwise the DTO is mapped onto the existing row and the undefined flags are given
        ''' defaults.
        ''' </summary>
        Private Sub UpdateOrAddSampleTypeRecord(aNewSampleType As SampleTypeFullDTO, aOldSampleType As SampleTypeFullDTO)

            Dim lSampleType = Session.Context.RndvSt.FindFast(Session.Context, aNewSampleType.ID, aNewSampleType.ObjectVersion)

            If lSampleType Is Nothing Then
                ' Emptying the old access rights makes the later AccessRights.Update in
                ' UpdateSampleType treat all rights as new for the inserted row.
                aOldSampleType.AccessRights = New List(Of AccessRightDTO)
                If aNewSampleType.ID = aOldSampleType.ID Then
                    ' insert new version
                    InsertSampleType(aNewSampleType)
                Else
                    ' With a different ID the old DTO is passed along, so the insert is audited as
                    ' an update against the old values.
                    InsertSampleType(aNewSampleType, , aOldSampleType)
                End If
            Else
                CustomMapper.Map(aNewSampleType, lSampleType)

                ' Undefined flags are stored as defaults: Undefined ALLOW_ANY_PP becomes False and
                ' Undefined INHERIT_AU becomes Yes.
                lSampleType.ALLOW_ANY_PP = If(aNewSampleType.AllowAnyParameterProfile = NullableBool.Undefined, NullableBool.False, aNewSampleType.AllowAnyParameterProfile)
                lSampleType.INHERIT_AU = If(aNewSampleType.InheritAttribute = ThreeState.Undefined, ThreeState.Yes, aNewSampleType.InheritAttribute)
                lSampleType.WHAT = What.ObjectUpdated.ToString()
            End If
        End Sub

        ''' <summary>
        ''' Adds a new sample type row to the context. It refuses a short description already used
        ''' by another sample type id, forces the fixed status 1000003 and its flags, and fills
        ''' defaulted fields. Life cycle versions are set to the active ones, and the audit WHAT and
        ''' description are set before AddFast.
        ''' </summary>
        Private Sub InsertSampleType(aNewSampleTypeDto As SampleTypeFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldSampleTypeDto As SampleTypeFullDTO = Nothing)
            Dim lNewSampleType As New SampleTypeRecord
            Dim lOldSampleType As New SampleTypeRecord

            CustomMapper.Map(aNewSampleTypeDto, lNewSampleType)

            Using lSession = Factory.SessionFactoryLocator.Factory.Create(Session)
                ' The comparison ignores case and excludes rows with the same ST, so versions of
                ' one sample type may share a description. The check runs in a separate session
                ' created from the current one and disposed right after.
                If lSession.Context.RndvSt.Where(Function(lSt) lSt.SHORT_DESC.ToLower() = lNewSampleType.SHORT_DESC.ToLower() AndAlso lSt.ST <> lNewSampleType.ST).
                    Select(Function(lSt) lSt).Any() Then
                    Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))

                End If

            End Using

            ' Single throws if status 1000003 is missing or appears more than once.
            Dim lDefaultSubsample = Session.Context.RndvSs.
                 Where(Function(lSs) lSs.SS = 1000003).
                 Select(Function(lSs) lSs).Single()

            lNewSampleType.ALLOW_MODIFY = lDefaultSubsample.ALLOW_MODIFY
            lNewSampleType.ACTIVE = lDefaultSubsample.ACTIVE
            ' Undefined INVERT_FREQ is stored as False.
            lNewSampleType.INVERT_FREQ = If(lNewSampleType.INVERT_FREQ = NullableBool.Undefined, NullableBool.False, lNewSampleType.INVERT_FREQ)
            ' SC_LC falls back to the fixed id 1000006 when the DTO left it empty.
            lNewSampleType.SC_LC = If(lNewSampleType.SC_LC.HasValue, lNewSampleType.SC_LC, 1000006)

            ' As elsewhere, -1 asks for the active version of the given life cycle.
            Dim lLCVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lNewSampleType.LC, -1)

            Dim lSCLCVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lNewSampleType.SC_LC, -1)

            lNewSampleType.LC_VERSION = lLCVersion
            lNewSampleType.SC_LC_VERSION = lSCLCVersion
            lNewSampleType.SS = 1000003

            lNewSampleType.INHERIT_AU = If(aNewSampleTypeDto.InheritAttribute = ThreeState.Undefined, ThreeState.Yes, aNewSampleTypeDto.InheritAttribute)
            lNewSampleType.ALLOW_ANY_PP = If(aNewSampleTypeDto.AllowAnyParameterProfile = NullableBool.Undefined, NullableBool.False, aNewSampleTypeDto.AllowAnyParameterProfile)       'Nov 9, 2019; for New PP change

            ' The base version is given only when CreateNewVersion calls this method; its audit
            ' description then records which version was copied.
            If (aBaseEntityVersion.HasValue = True) Then
                Dim lDescriptionProperties As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                lDescriptionProperties.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription(), aBaseEntityVersion)
                lNewSampleType.SetAuditWhatDescription(What.ObjectVersionCreated.GetDescription(), Session, Nothing, lDescriptionProperties)
            End If

            ' Without an old DTO the row is audited as created. With one, it is audited as
            ' updated, and the description is built against the old values mapped into a record.
            If aOldSampleTypeDto Is Nothing Then
                lNewSampleType.WHAT = What.ObjectCreated.ToString()
            Else
                lNewSampleType.WHAT = What.ObjectUpdated.ToString()
                CustomMapper.Map(aOldSampleTypeDto, lOldSampleType)
                lNewSampleType.SetAuditWhatDescription(lNewSampleType.WHAT, Session, lOldSampleType, Nothing)
            End If

            ' The row is only added to the context here; saving happens outside this method.
            Session.Context.RndvSt.AddFast(Session.Context, lNewSampleType)
        End Sub


        ''' <summary>
        ''' Clears LastCount, LastScheduled and LastValue on every info and parameter profile, so a
        ''' newly created sample type does not carry over counter values from the incoming DTO.
        ''' Nothing lists are skipped.
        ''' </summary>
        Private Sub ResetAFCounters(ByVal aSampleType As SampleTypeFullDTO)
            If aSampleType.InfoProfiles IsNot Nothing Then
                For Each lInfoProfile In aSampleType.InfoProfiles
                    lInfoProfile.LastCount = 0
                    lInfoProfile.LastScheduled = Nothing
                    lInfoProfile.LastValue = Nothing
                Next
            End If

            If aSampleType.ParameterProfiles IsNot Nothing Then
                For Each lParameterProfile In aSampleType.ParameterProfiles
                    lParameterProfile.LastCount = 0
                    lParameterProfile.LastScheduled = Nothing
                    lParameterProfile.LastValue = Nothing
                Next
            End If
        End Sub


        ''' <summary>
        ''' Copies each language row of the parent version to aCurrentVersion, keeping ST, language,
        ''' short description and description. All three arguments must have values.
        ''' </summary>
        Private Sub AddTranslationsToStandardProperties(aParentID As Decimal?, aParentVersion As Decimal?, aCurrentVersion As Decimal?)
            Dim lSampleTypeTranslations = Session.Context.RndvStLang.
                Where(Function(x) x.ST = aParentID.Value AndAlso x.VERSION = aParentVersion.Value)

            For Each lSampleTypeAttributeTranslation In lSampleTypeTranslations
                Dim lDuplicatedModel = New RndvStLang() With {.ST = lSampleTypeAttributeTranslation.ST,
                                                            .VERSION = aCurrentVersion.Value,
                                                            .LanguageId = lSampleTypeAttributeTranslation.LanguageId,
                                                            .SHORT_DESC = lSampleTypeAttributeTranslation.SHORT_DESC,
                                                            .DESCRIPTION = lSampleTypeAttributeTranslation.DESCRIPTION}

                Session.Context.RndvStLang.Add(lDuplicatedModel)
            Next
        End Sub

        ''' <summary>
        ''' Returns the ST of the first active row whose short description matches exactly. If there
        ''' is none, it throws a BusinessException whose translated message is formatted with the
        ''' description.
        ''' </summary>
        Public Function GetSampleTypeIdByShortDescription(aShortDesc As String) As Decimal? Implements RnD.BusinessLayer.Interfaces.SampleType.ISampleType.GetSampleTypeIdByShortDescription
            Dim lSampleType As SampleTypeRecord = Session.Context.RndvSt.FirstOrDefault(Function(x) (x.ACTIVE = NullableBool.True AndAlso x.SHORT_DESC.Equals(aShortDesc)))
            If lSampleType Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("SampleTypeNotFoundOrHasNoActiveVersion"), aShortDesc))
            End If
            Return lSampleType.ST
        End Function


        ''' <summary>
        ''' Each helper below is created on the first read of its property, with the current
        ''' Session, and reused for the rest of this object's life.
        ''' </summary>
        Private mParameterProfiles As SampleTypeParameterProfiles
        Private ReadOnly Property ParameterProfiles As SampleTypeParameterProfiles
            Get
                If mParameterProfiles Is Nothing Then
                    mParameterProfiles = New SampleTypeParameterProfiles(Session)
                End If
                Return mParameterProfiles
            End Get
        End Property

        Private mSampleTypeParameterProfileAttributes As SampleTypeParameterProfileAttributes
        Private ReadOnly Property SampleTypeParameterProfileAttributes As SampleTypeParameterProfileAttributes
            Get
                If mSampleTypeParameterProfileAttributes Is Nothing Then
                    mSampleTypeParameterProfileAttributes = New SampleTypeParameterProfileAttributes(Session)
                End If
                Return mSampleTypeParameterProfileAttributes
            End Get
        End Property

        Private mInfoProfiles As SampleTypeInfoProfiles
        Private ReadOnly Property InfoProfiles As SampleTypeInfoProfiles
            Get
                If mInfoProfiles Is Nothing Then
                    mInfoProfiles = New SampleTypeInfoProfiles(Session)
                End If
                Return mInfoProfiles
            End Get
        End Property

        Private mSubSamples As SampleTypeSubSamples
        Private ReadOnly Property SubSamples As SampleTypeSubSamples
            Get
                If mSubSamples Is Nothing Then
                    mSubSamples = New SampleTypeSubSamples(Session)
                End If
                Return mSubSamples
            End Get
        End Property

        Private mAttributes As SampleTypeAttributes
        Private ReadOnly Property Attributes As SampleTypeAttributes
            Get
                If mAttributes Is Nothing Then
                    mAttributes = New SampleTypeAttributes(Session)
                End If
                Return mAttributes
            End Get
        End Property

        ''' <summary>
        ''' The location helper serves GetFull, CreateNewVersion and UpdateSampleType; its Update
        ''' also receives the object type along with the id and version.
        ''' </summary>
        Private mLocations As Location.LocationLinks
        Private ReadOnly Property Locations As Location.LocationLinks
            Get
                If mLocations Is Nothing Then
                    mLocations = New Location.LocationLinks(Session)
                End If
                Return mLocations
            End Get
        End Property

        ''' <summary>
        ''' Access rights are read as headers only in CreateNewVersion; UpdateSampleType passes the
        ''' DTO lists to Update as they are, without converting them to lists first.
        ''' </summary>
        Private mSampleTypeAccessRights As SampleTypeAccessRights
        Private ReadOnly Property AccessRights As SampleTypeAccessRights
            Get
                If mSampleTypeAccessRights Is Nothing Then
                    mSampleTypeAccessRights = New SampleTypeAccessRights(Session)
                End If
                Return mSampleTypeAccessRights
            End Get
        End Property

        ''' <summary>
        ''' The planner is used only by UpdateLastScheduled.
        ''' </summary>
        Private mObjectPlanner As ObjectPlanner.ObjectPlanner
        Private ReadOnly Property ObjectPlanner As ObjectPlanner.ObjectPlanner
            Get
                If mObjectPlanner Is Nothing Then
                    mObjectPlanner = New ObjectPlanner.ObjectPlanner(Session)
                End If
                Return mObjectPlanner
            End Get
        End Property

        ''' <summary>
        ''' The SOP helper reads the assigned document in GetFull and writes it in CreateNewVersion
        ''' and UpdateSampleType.
        ''' </summary>
        Private mSopDocumentAssigner As SampleTypeSOPDocument
        Private ReadOnly Property SopDocumentAssigner As SampleTypeSOPDocument
            Get
                If mSopDocumentAssigner Is Nothing Then
                    mSopDocumentAssigner = New SampleTypeSOPDocument(Session)
                End If
                Return mSopDocumentAssigner
            End Get
        End Property

        ''' <summary>
        ''' Info profile attribute headers are looked up by sample type, version, info profile, its
        ''' version and sequence.
        ''' </summary>
        Private mSampleTypeInfoProfileAttributes As SampleTypeInfoProfileAttributes
        Private ReadOnly Property SampleTypeInfoProfileAttributes As SampleTypeInfoProfileAttributes
            Get
                If mSampleTypeInfoProfileAttributes Is Nothing Then
                    mSampleTypeInfoProfileAttributes = New SampleTypeInfoProfileAttributes(Session)
                End If
                Return mSampleTypeInfoProfileAttributes
            End Get
        End Property
    End Class

End Namespace
