' Reads and writes the links between a sample type and its info profiles (RndvStIp rows) through
' the session's EF context. The read methods load a sample type with GetSampleType and walk its
' RndvStIps. They resolve each linked info profile through NavigableRndvStIp and map the result to
' header or full DTOs, and GetFull repeats this for every active sample type. Writes enter through
' Update, which numbers new items, compares the new list against the old one and calls Save only
' when they differ; Save pairs each new item with an old one and a database row, hands it to
' AddOrUpdate, then deletes the leftovers. Attribute changes go through the lazily created
' Attributes helper, and writes tag rows with a WHAT value plus an audit description holding the
' info profile short description.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common
Imports RnD.BusinessLayer.EF.Navigable
Imports Ninject.Infrastructure.Language
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.SampleType
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.SampleType
Imports RnD.Common.Exceptions
Imports RnD.Model.EF.ExtensionMethods

Namespace SampleType
    Public Class SampleTypeInfoProfiles
        Inherits BusinessObject
        Implements ISampleTypeInfoProfiles

        ''' <summary>
        ''' Friend, so only code in this assembly creates instances; the session handed to the base
        ''' class is the same one the Attributes helper receives later.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetFull() As IEnumerable(Of SampleTypeFullDTO) Implements ISampleTypeInfoProfiles.GetFull
            Dim lSampleTypes = New List(Of SampleTypeFullDTO)()

            ' Only sample types whose ACTIVE equals NullableBool.True are read, and ToList
            ' materializes the projection once. Each item then triggers its own lookups in
            ' GetFullRelations, which throws if that sample type cannot be found again by ID and
            ' ObjectVersion.
            Dim lDTOlist = CType(Session.Context.RndvSt, IQueryable(Of SampleTypeRecord)).Where(Function(lUvst) lUvst.ACTIVE = NullableBool.True).Select(CustomMapper.RndvSt_FullDto) _
                .ToList()

            Dim lSampleTypeDto As SampleTypeFullDTO
            For Each lSampleTypeDto In lDTOlist
                ' Filled as SampleTypes.GetFull fills it: a link whose info profile cannot be resolved
                ' is left out instead of failing the whole call.
                lSampleTypeDto.InfoProfiles = GetFullRelations(lSampleTypeDto.ID, lSampleTypeDto.ObjectVersion)
                lSampleTypes.Add(lSampleTypeDto)
            Next

            Return lSampleTypes

        End Function

        ''' <summary>
        ''' Returns the info profile headers a sample type links to, each carrying the link's SEQ as
        ''' Sequence. It throws BusinessException when the sample type is missing and
        ''' InconsistencyException when any link cannot be resolved, so one broken link fails the
        ''' whole call. The result is an in-memory list wrapped with AsQueryable, so further query
        ''' operators run in memory, not in the database.
        ''' </summary>
        Friend Function GetInfoProfiles(ByVal aSampleTypeId As Decimal, aSampleTypeVersion As Decimal) As IQueryable(Of InfoProfileHeaderDTO)
            Dim lSampleType As SampleTypeRecord = GetSampleType(aSampleTypeId, aSampleTypeVersion)

            Dim lDtoList = New List(Of InfoProfileHeaderDTO)

            For Each lRndvStIp In lSampleType.RndvStIps
                Dim lRndvIp = (New NavigableRndvStIp(Session, lRndvStIp, True)).RndvIp
                If lRndvIp Is Nothing Then
                    Throw New InconsistencyException(GetTranslatedException("InfoProfileNotFound"))
                Else
                    Dim lDto As New InfoProfileHeaderDTO
                    CustomMapper.Map(lRndvIp, lDto)
                    lDto.Sequence = lRndvStIp.SEQ
                    lDtoList.Add(lDto)
                End If


            Next
            Return lDtoList.AsQueryable
        End Function

        ''' <summary>
        ''' Same walk as GetInfoProfiles, but each DTO is mapped from the link row itself and only
        ''' Description comes from the resolved info profile; an unresolved link throws.
        ''' </summary>
        Friend Function GetHeaderRelations(ByVal aSampleTypeId As Decimal, ByVal aSampleTypeVersion As Decimal) _
            As IQueryable(Of SampleTypeInfoProfileHeaderDTO) Implements ISampleTypeInfoProfiles.GetHeaderRelations
            Dim lSampleType As SampleTypeRecord = GetSampleType(aSampleTypeId, aSampleTypeVersion)

            Dim lDtoList = New List(Of SampleTypeInfoProfileHeaderDTO)

            For Each lRndvStIp In lSampleType.RndvStIps
                Dim lDto As New SampleTypeInfoProfileHeaderDTO
                CustomMapper.Map(lRndvStIp, lDto)
                Dim lRndvIp = (New NavigableRndvStIp(Session, lRndvStIp, True)).RndvIp
                If lRndvIp Is Nothing Then
                    Throw New InconsistencyException(GetTranslatedException("InfoProfileNotFound"))
                End If
                lDto.Description = lRndvIp.DESCRIPTION

                lDtoList.Add(lDto)
            Next

            Return lDtoList.AsQueryable
        End Function

        ''' <summary>
        ''' Unlike the two methods above, an unresolved link does not throw: it falls back to any
        ''' info profile row with the same IP, and only a link with no such row at all is dropped.
        ''' Results are ordered by Position.
        ''' </summary>
        Friend Function GetFullRelations(ByVal aSampleTypeId As Decimal?, ByVal aSampleTypeVersion As Decimal?) _
            As IQueryable(Of SampleTypeInfoProfileFullDTO)
            Dim lSampleType As SampleTypeRecord = GetSampleType(aSampleTypeId, aSampleTypeVersion)

            Dim lDtoList = New List(Of SampleTypeInfoProfileFullDTO)

            For Each lRndvStIp In lSampleType.RndvStIps
                Dim lDto As New SampleTypeInfoProfileFullDTO
                CustomMapper.Map(lRndvStIp, lDto)
                Dim lRndvIp = (New NavigableRndvStIp(Session, lRndvStIp, True)).RndvIp
                If lRndvIp Is Nothing Then
                    'should find a default description
                    lRndvIp = Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = lRndvStIp.IP)
                    If lRndvIp Is Nothing Then
                        Continue For
                    End If
                    lDto.ShortDescription = lRndvIp.SHORT_DESC
                Else
                    lDto.Description = lRndvIp.DESCRIPTION
                    lDto.ShortDescription = lRndvIp.SHORT_DESC

                    ' Null link fields inherit from the info profile: a link with no title of its
                    ' own shows DSP_TITLE, or DESCRIPTION when that is also null. AddInfoProfile
                    ' stores a title only when it differs, which keeps this round trip stable.
                    ' Example: link title Nothing, profile DSP_TITLE Nothing, DESCRIPTION "pH"
                    ' gives DisplayTitle "pH".
                    If lDto.DisplayTitle Is Nothing Then
                        If lRndvIp.DSP_TITLE Is Nothing Then
                            lDto.DisplayTitle = lRndvIp.DESCRIPTION
                        Else
                            lDto.DisplayTitle = lRndvIp.DSP_TITLE
                        End If
                    End If
                    If lDto.ImageLink Is Nothing Then
                        lDto.ImageLink = lRndvIp.IMG_LINK
                    End If
                End If
                ' Attributes are not loaded here; every full DTO leaves with an empty attribute
                ' list.
                lDto.Attributes = New List(Of AttributeDTO)
                lDto.Translations = MultiLanguage.GetTranslations(lDto)
                lDto.LocalizableProperties = MultiLanguage.GetProperties(lDto)
                ' An IP_Version of -1 marks a link that follows the info profile's current
                ' version; Save turns a True UseCurrentVersion back into -1 before writing.
                lDto.UseCurrentVersion = (lDto.IP_Version = -1)
                lDtoList.Add(lDto)
            Next

            Return lDtoList.OrderBy(Function(aX) aX.Position).AsQueryable
        End Function

        ''' <summary>
        ''' Sequence and Position are assigned to new items before comparing, so both the comparison
        ''' and Save see the final numbering. When nothing differs, no row is touched.
        ''' aOldInfoProfiles is passed on to Save, which consumes it.
        ''' </summary>
        Friend Sub Update(aNewInfoProfiles As List(Of SampleTypeInfoProfileFullDTO),
                          aOldInfoProfiles As List(Of SampleTypeInfoProfileFullDTO),
                          aParentId As Decimal?, aParentVersion As Decimal?)
            SequenceCalculator.AssignSequenceToNewItems(aNewInfoProfiles.ToEnumerable())
            SequenceCalculator.AssignPositionToNewItems(aNewInfoProfiles.ToEnumerable())
            SequenceCalculator.VerifyAndUpdatePositions(aNewInfoProfiles.ToEnumerable(), True)
            Dim lComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer()
            Dim lComparisonResult As ComparisonResult = lComparer.Compare(aNewInfoProfiles, aOldInfoProfiles)
            If lComparisonResult.Differences.Any() Then Save(aNewInfoProfiles, aOldInfoProfiles, aParentId, aParentVersion)
        End Sub

        ''' <summary>
        ''' Adds one link row per DTO without checking for existing rows. VERSION comes from
        ''' aParentVersion, which must have a value or .Value throws; ST and the other fields come
        ''' from the mapping. Each row is marked Create and audited with the DTO's short
        ''' description.
        ''' </summary>
        Friend Sub InsertInfoProfiles(aInfoProfiles As List(Of SampleTypeInfoProfileFullDTO), aParentVersion As Decimal?)

            For Each iInfoProfile As SampleTypeInfoProfileFullDTO In aInfoProfiles
                Dim lDtoRndvStIp As New RndvStIp

                CustomMapper.Map(iInfoProfile, lDtoRndvStIp)
                lDtoRndvStIp.VERSION = aParentVersion.Value
                lDtoRndvStIp.WHAT = What.Create.ToString
                Dim lAddWhatDescription As New Dictionary(Of String, Object)
                lAddWhatDescription.Add("IP_SHORT_DESC", iInfoProfile.ShortDescription)
                lDtoRndvStIp.SetAuditWhatDescription(lDtoRndvStIp.WHAT, Session, Nothing, lAddWhatDescription)
                Session.Context.RndvStIp.AddFast(Session.Context, lDtoRndvStIp)
            Next

        End Sub

        ''' <summary>
        ''' Items are paired by ST, Version, IP and Sequence. Every matched old item is removed from
        ''' aOldInfoProfiles, so after the first loop the caller's list holds only the links to
        ''' delete.
        ''' </summary>
        Private Sub Save(
            aNewInfoProfiles As ICollection(Of SampleTypeInfoProfileFullDTO),
            aOldInfoProfiles As ICollection(Of SampleTypeInfoProfileFullDTO),
            ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

            For Each lNewInfoProfile As SampleTypeInfoProfileFullDTO In aNewInfoProfiles

                ' Normalizes the flag into its stored form: a True UseCurrentVersion forces
                ' IP_Version to -1 whatever it held, Nothing included.
                If lNewInfoProfile.UseCurrentVersion AndAlso (lNewInfoProfile.IP_Version Is Nothing OrElse lNewInfoProfile.IP_Version <> -1) Then
                    lNewInfoProfile.IP_Version = -1
                End If

                Dim lOldInfoProfile = aOldInfoProfiles.FirstOrDefault(Function(aX) aX.ST.Equals(lNewInfoProfile.ST) AndAlso
                                                                               aX.Version.Equals(lNewInfoProfile.Version) AndAlso
                                                                               aX.IP.Equals(lNewInfoProfile.IP) AndAlso
                                                                               aX.Sequence.Equals(lNewInfoProfile.Sequence))
                ' The database row is looked up by parent key plus IP and Sequence independently
                ' of the old-list match. An item missing from the old list but present in the
                ' database is therefore updated rather than inserted again.
                Dim lItemFromDb As RndvStIp = Session.Context.RndvStIp.FindFast(Session.Context, aParentId, aParentVersion,
                                                                                  lNewInfoProfile.IP, lNewInfoProfile.Sequence)
                If lOldInfoProfile IsNot Nothing Then
                    aOldInfoProfiles.Remove(lOldInfoProfile)
                End If
                AddOrUpdate(lNewInfoProfile, lOldInfoProfile, lItemFromDb, aParentId, aParentVersion)
            Next
            ' The anonymous projection is evaluated lazily, running one FindFast per leftover old
            ' item as the loop advances; old items with no database row are skipped.
            For Each lOldInfoProfileDto In aOldInfoProfiles _
                .Select(Function(lOldInfoProfile) New With {
                            .lItemFromDatabase = Session.Context.RndvStIp.FindFast(Session.Context, aParentId, aParentVersion,
                                                                                   lOldInfoProfile.IP, lOldInfoProfile.Sequence),
                            .lAttributes = lOldInfoProfile.Attributes})

                If lOldInfoProfileDto.lItemFromDatabase IsNot Nothing Then
                    lOldInfoProfileDto.lItemFromDatabase.WHAT = What.Delete.ToString
                    Dim lSdaAddRemoveWhatDescription As New Dictionary(Of String, Object)
                    Dim lShortDescription As String
                    Dim lRndvIp = (New NavigableRndvStIp(Session, lOldInfoProfileDto.lItemFromDatabase, True)).RndvIp
                    ' The short description for the audit text comes from the linked version, else
                    ' from any row with the same IP; when neither exists the loop continues and
                    ' that row is not removed.
                    If lRndvIp Is Nothing Then
                        Dim lAnyVersionRndvIp = Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = lOldInfoProfileDto.lItemFromDatabase.IP)
                        If lAnyVersionRndvIp Is Nothing Then
                            Continue For
                        End If
                        lShortDescription = lAnyVersionRndvIp.SHORT_DESC
                    Else
                        lShortDescription = lRndvIp.SHORT_DESC
                    End If
                    lSdaAddRemoveWhatDescription.Add("IP_SHORT_DESC", lShortDescription)
                    lOldInfoProfileDto.lItemFromDatabase.SetAuditWhatDescription(
                        lOldInfoProfileDto.lItemFromDatabase.WHAT, Session,
                        Nothing, lSdaAddRemoveWhatDescription)
                    Session.Context.RndvStIp.Remove(lOldInfoProfileDto.lItemFromDatabase)
                    ' Deleting the link also removes its attributes: Attributes.Update gets an
                    ' empty new list and the old attributes, with the removed row as parent.
                    If lOldInfoProfileDto.lAttributes IsNot Nothing AndAlso lOldInfoProfileDto.lAttributes.Any() Then
                        Attributes.Update(New List(Of AttributeDTO), lOldInfoProfileDto.lAttributes.ToList(),
                                          lOldInfoProfileDto.lItemFromDatabase)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Chooses insert or update purely by whether the database row exists; translations are
        ''' updated in both cases.
        ''' </summary>
        Private Sub AddOrUpdate(
            ByVal aNewInfoProfile As SampleTypeInfoProfileFullDTO,
            ByVal aOldInfoProfile As SampleTypeInfoProfileFullDTO,
            ByVal aItemFromDb As RndvStIp, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            If aItemFromDb Is Nothing Then
                AddInfoProfile(aNewInfoProfile, aParentId, aParentVersion)
            Else
                UpdateInfoProfile(aNewInfoProfile, aOldInfoProfile, aItemFromDb)
            End If

            MultiLanguage.UpdateTranslations(aNewInfoProfile)
        End Sub

        ''' <summary>
        ''' Builds a new link row under aParentId and aParentVersion; these, IP and Sequence must
        ''' all have values since .Value is read. Undefined enums get defaults: FrequencyType
        ''' becomes Always, and InheritAttributes and IsProtected become No. A count-based frequency
        ''' always gets unit "sc".
        ''' </summary>
        Private Sub AddInfoProfile(aInfoProfile As SampleTypeInfoProfileFullDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

            Dim lDtoRndvStIp As RndvStIp = New RndvStIp() With {.ST = aParentId.Value, .VERSION = aParentVersion.Value}
            lDtoRndvStIp.IP = aInfoProfile.IP.Value
            lDtoRndvStIp.IP_VERSION = aInfoProfile.IP_Version
            lDtoRndvStIp.FREQ_TP = If(aInfoProfile.FrequencyType = FrequencyType.Undefined, FrequencyType.Always, aInfoProfile.FrequencyType)
            lDtoRndvStIp.FREQ_UNIT = If(aInfoProfile.FrequencyType = FrequencyType.CountBased, "sc", aInfoProfile.FrequencyUnit)
            lDtoRndvStIp.FREQ_VAL = aInfoProfile.FrequencyValue
            lDtoRndvStIp.INVERT_FREQ = If(aInfoProfile.InvertFrequency = NullableBool.Undefined, NullableBool.Undefined, aInfoProfile.InvertFrequency)
            lDtoRndvStIp.INHERIT_AU = If(aInfoProfile.InheritAttributes = ThreeState.Undefined, ThreeState.No, aInfoProfile.InheritAttributes)
            lDtoRndvStIp.IS_PROTECTED = If(aInfoProfile.IsProtected = ThreeState.Undefined, ThreeState.No, aInfoProfile.IsProtected)
            lDtoRndvStIp.LAST_CNT = aInfoProfile.LastCount
            lDtoRndvStIp.LAST_SCHED = aInfoProfile.LastScheduled
            lDtoRndvStIp.LAST_VAL = aInfoProfile.LastValue
            lDtoRndvStIp.SEQ = aInfoProfile.Sequence.Value
            lDtoRndvStIp.HIDDEN = aInfoProfile.IsHidden
            lDtoRndvStIp.IMG_LINK = aInfoProfile.ImageLink
            lDtoRndvStIp.DSP_TITLE = aInfoProfile.DisplayTitle
            lDtoRndvStIp.POSITION = aInfoProfile.Position

            ' lItemFromDb is the new row itself, so the block below always runs.
            Dim lItemFromDb = lDtoRndvStIp
            If lItemFromDb IsNot Nothing Then
                Dim lRndvIp As RndvIp
                ' With -1, the title is compared against the active version of the info profile,
                ' or the highest VERSION when none is active; otherwise it is compared against the
                ' exact IP_Version.
                If aInfoProfile.IP_Version = -1 Then
                    lRndvIp = Session.Context.RndvIp.Where(Function(aRndvIp) aRndvIp.IP = aInfoProfile.IP AndAlso aRndvIp.ACTIVE = NullableBool.True).FirstOrDefault()

                    If lRndvIp Is Nothing Then
                        lRndvIp = Session.Context.RndvIp.Where(Function(aRndvIp) aRndvIp.IP = aInfoProfile.IP).OrderByDescending(
                            Function(x) x.VERSION).FirstOrDefault()
                    End If
                Else
                    lRndvIp = Session.Context.RndvIp.Where(Function(aRndvIp) aRndvIp.IP = aInfoProfile.IP AndAlso aRndvIp.VERSION = aInfoProfile.IP_Version).FirstOrDefault()
                End If
                ' VB string = treats Nothing and "" alike, so an empty DSP_TITLE falls back to
                ' DESCRIPTION, and a title equal to the effective one is stored as Nothing.
                ' Example: with DSP_TITLE Nothing and DESCRIPTION "pH", a DTO title "pH" stores
                ' Nothing and "Acidity" stores "Acidity".
                Dim lDspTitle As String = If(lRndvIp.DSP_TITLE = Nothing, lRndvIp.DESCRIPTION, lRndvIp.DSP_TITLE)
                lItemFromDb.DSP_TITLE = If(aInfoProfile.DisplayTitle = lDspTitle, Nothing, aInfoProfile.DisplayTitle)
            End If

            ' The same inherit-by-null rule applies to the image: a link image equal to the linked
            ' profile's IMG_LINK is cleared, matching how GetFullRelations fills a null ImageLink.
            Dim lLinkedRndvIp = (New NavigableRndvStIp(Session, lItemFromDb, True)).RndvIp

            If lLinkedRndvIp IsNot Nothing Then
                If lItemFromDb.IMG_LINK IsNot Nothing AndAlso lItemFromDb.IMG_LINK.Equals(lLinkedRndvIp.IMG_LINK) Then
                    lItemFromDb.IMG_LINK = Nothing
                End If
            End If

            lItemFromDb.WHAT = What.Create.ToString
            Dim lSdaAddWhatDescription As New Dictionary(Of String, Object)
            lSdaAddWhatDescription.Add("IP_SHORT_DESC", aInfoProfile.ShortDescription)
            lItemFromDb.SetAuditWhatDescription(lItemFromDb.WHAT, Session, Nothing, lSdaAddWhatDescription)


            Session.Context.RndvStIp.AddFast(Session.Context, lItemFromDb)

            ' Attributes are re-parented to this link and saved as all new, with an empty old
            ' list. They are attached to the row found again by parent key, IP and Sequence.
            If aInfoProfile.Attributes IsNot Nothing AndAlso aInfoProfile.Attributes.Any() Then
                Dim lAttributes As List(Of AttributeDTO) = aInfoProfile.Attributes.ToList()

                For Each lAttribute As AttributeDTO In lAttributes
                    lAttribute.ParentId = aParentId
                    lAttribute.ParentVersion = aParentVersion
                Next

                Dim lItemAttributeFromDb = Session.Context.RndvStIp.FindFast(Session.Context, aParentId, aParentVersion,
                                                              aInfoProfile.IP, aInfoProfile.Sequence)

                Attributes.Update(lAttributes, New List(Of AttributeDTO), lItemAttributeFromDb)
            End If

        End Sub

        ''' <summary>
        ''' The comparison baseline is the paired old DTO when there is one, else the database row
        ''' mapped to a DTO. Row fields are written only when differences exist, but attributes and
        ''' the audit data are updated either way.
        ''' </summary>
        Private Sub UpdateInfoProfile(ByVal aNewInfoProfile As SampleTypeInfoProfileFullDTO, ByVal aOldInfoProfile As SampleTypeInfoProfileFullDTO,
                                      ByVal aItemFromDb As RndvStIp)
            Dim lComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(SampleTypeInfoProfileFullDTO))
            Dim lDto As New SampleTypeInfoProfileFullDTO
            If aOldInfoProfile IsNot Nothing Then
                lDto = aOldInfoProfile
            Else
                CustomMapper.Map(aItemFromDb, lDto)
            End If
            Dim lSdaAddRemoveWhatDescription As New Dictionary(Of String, Object)
            Dim lComparisonResult As ComparisonResult = lComparer.Compare(aNewInfoProfile, lDto)

            If lComparisonResult.Differences.Any() Then
                ' The clone starts from the stored row rather than from the caller's DTO, and the
                ' comparison result is applied to it with SetObjectDifferenceOnly before anything
                ' is written back.
                Dim lCloneDto As New SampleTypeInfoProfileFullDTO
                CustomMapper.Map(aItemFromDb, lCloneDto)
                lComparisonResult.SetObjectDifferenceOnly(lCloneDto)

                lCloneDto.InheritAttributes = If(aNewInfoProfile.InheritAttributes = ThreeState.Undefined, ThreeState.No, aNewInfoProfile.InheritAttributes)
                lCloneDto.IsProtected = If(aNewInfoProfile.IsProtected = ThreeState.Undefined, ThreeState.No, aNewInfoProfile.IsProtected)

                ' SEQ is part of the key FindFast uses. A changed sequence is therefore handled by
                ' removing the stored row and adding a replacement built from its values overlaid
                ' with the clone, rather than editing the row in place.
                If lCloneDto.Sequence.Value <> aItemFromDb.SEQ Then
                    Dim lHist As New RndvStIp With
                                    {
                                        .FREQ_TP = aItemFromDb.FREQ_TP,
                                        .FREQ_UNIT = aItemFromDb.FREQ_UNIT,
                                        .FREQ_VAL = aItemFromDb.FREQ_VAL,
                                        .HIDDEN = aItemFromDb.HIDDEN,
                                        .INHERIT_AU = aItemFromDb.INHERIT_AU,
                                        .INVERT_FREQ = aItemFromDb.INVERT_FREQ,
                                        .IP = aItemFromDb.IP,
                                        .IP_VERSION = aItemFromDb.IP_VERSION,
                                        .IS_PROTECTED = aItemFromDb.IS_PROTECTED,
                                        .LAST_CNT = aItemFromDb.LAST_CNT,
                                        .LAST_SCHED = aItemFromDb.LAST_SCHED,
                                        .LAST_VAL = aItemFromDb.LAST_VAL,
                                        .ST = aItemFromDb.ST,
                                        .VERSION = aItemFromDb.VERSION,
                                        .POSITION = aItemFromDb.POSITION
                                    }

                    aItemFromDb.WHAT = What.Update.ToString
                    Session.Context.RndvStIp.RemoveFast(Session.Context, aItemFromDb)

                    CustomMapper.Map(lCloneDto, lHist)
                    lHist.FREQ_UNIT = If(lHist.FREQ_TP = FrequencyType.CountBased, "sc", lHist.FREQ_UNIT)

                    lHist.WHAT = What.Update.ToString

                    lSdaAddRemoveWhatDescription.Clear()
                    lSdaAddRemoveWhatDescription.Add("IP_SHORT_DESC", aNewInfoProfile.ShortDescription)
                    lHist.SetAuditWhatDescription(lHist.WHAT, Session, Nothing, lSdaAddRemoveWhatDescription)

                    Session.Context.RndvStIp.AddFast(Session.Context, lHist)
                Else
                    ' When the sequence is unchanged, the clone is mapped onto the tracked row,
                    ' and "sc" is forced for a count-based frequency as in AddInfoProfile.
                    CustomMapper.Map(lCloneDto, aItemFromDb)
                    aItemFromDb.FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "sc", aItemFromDb.FREQ_UNIT)
                End If

            End If

            ' Attributes are synced on every update, with missing lists treated as empty; the row
            ' is found by the new DTO's own ST, Version, IP and Sequence.
            Dim lItemAttributeFromDb = Session.Context.RndvStIp.FindFast(Session.Context, aNewInfoProfile.ST, aNewInfoProfile.Version,
                                                              aNewInfoProfile.IP, aNewInfoProfile.Sequence)
            Attributes.Update(If(aNewInfoProfile.Attributes IsNot Nothing, aNewInfoProfile.Attributes.ToList(), New List(Of AttributeDTO)),
                              If(aOldInfoProfile IsNot Nothing AndAlso aOldInfoProfile.Attributes IsNot Nothing, aOldInfoProfile.Attributes.ToList(), New List(Of AttributeDTO)), lItemAttributeFromDb)

            aItemFromDb.WHAT = What.Update.ToString
            lSdaAddRemoveWhatDescription.Clear()
            ' The audit text uses the old short description when an old item was paired, else the
            ' new one.
            lSdaAddRemoveWhatDescription.Add("IP_SHORT_DESC", If(aOldInfoProfile IsNot Nothing, aOldInfoProfile.ShortDescription, aNewInfoProfile.ShortDescription))
            aItemFromDb.SetAuditWhatDescription(aItemFromDb.WHAT, Session, Nothing, lSdaAddRemoveWhatDescription)

        End Sub

        ''' <summary>
        ''' Shared lookup for the read methods; it throws BusinessException with the translated
        ''' "SampleTypeNotFound" text when no row matches the id and version.
        ''' </summary>
        Private Function GetSampleType(ByVal aSampleTypeId As Decimal?, ByVal aSampleTypeVersion As Decimal?) As SampleTypeRecord
            Dim lSampleType As SampleTypeRecord = Session.Context.RndvSt.FindFast(Session.Context, aSampleTypeId, aSampleTypeVersion)
            If lSampleType Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SampleTypeNotFound"))
            End If
            Return lSampleType
        End Function

        Private mSampleTypeInfoProfileAttributes As SampleTypeInfoProfileAttributes

        ''' <summary>
        ''' Created on first use and reused for the lifetime of this object, sharing its Session.
        ''' </summary>
        Private ReadOnly Property Attributes As SampleTypeInfoProfileAttributes
            Get
                If mSampleTypeInfoProfileAttributes Is Nothing Then
                    mSampleTypeInfoProfileAttributes = New SampleTypeInfoProfileAttributes(Session)
                End If
                Return mSampleTypeInfoProfileAttributes
            End Get
        End Property

    End Class
End Namespace
