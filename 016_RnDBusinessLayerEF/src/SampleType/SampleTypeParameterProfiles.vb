' Reads and writes the links between a sample type version and its parameter profiles (RndvStPp
' rows), mapping entity records to DTOs for header lists, full editing views, assignable lists and
' dropdowns. The read methods load the sample type through GetSampleType, then walk its RndvStPp
' collection, resolving each linked RndvPp through NavigableRndvStPp and logging or skipping links
' whose profile cannot be resolved. Update first normalises sequence and position on the incoming
' list and compares it with the old list. Only when they differ does it run Save, which pairs new
' items with old ones, adds or updates each through AddOrUpdate and deletes the old items left
' unmatched. Every add, update and delete passes through AddContextDescription so the row carries
' an audit WHAT code and description, and attribute changes go to a lazily created
' SampleTypeParameterProfileAttributes helper built on the same session.
Imports System.Data.Entity.SqlServer
Imports Ninject.Infrastructure.Language
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ContextKeys
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.SampleType
Imports RnD.Common.Configuration
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Common

Namespace SampleType
    ''' <summary>
    ''' Both helper objects below are created on first use from this instance's Session, so
    ''' attribute and context-key work runs against the same context as the queries here.
    ''' </summary>
    Public Class SampleTypeParameterProfiles
        Inherits SessionObject
        Implements ISampleTypeParameterProfiles

#Region " Members "

        ''' <summary>
        ''' Shared by all instances; used to record links whose parameter profile cannot be
        ''' resolved, so the read methods can skip them instead of failing the whole list.
        ''' </summary>
        Private Shared ReadOnly mLogger As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(SampleTypeParameterProfiles))
        ''' <summary>
        ''' Backing field for Attributes; stays Nothing until the property is first read.
        ''' </summary>
        Private mSampleTypeParameterProfileAttributes As SampleTypeParameterProfileAttributes
        ''' <summary>
        ''' Backing field for ContextKey; stays Nothing until the property is first read.
        ''' </summary>
        Private mContextKey As ContextKeys.ContextKey

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Friend, so instances are created only inside this assembly; the base class keeps the
        ''' session whose Context every query here uses.
        ''' </summary>
        Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Created on first access, so callers that never add, change or remove attributes never
        ''' build the helper.
        ''' </summary>
        Private ReadOnly Property Attributes As SampleTypeParameterProfileAttributes
            Get
                If mSampleTypeParameterProfileAttributes Is Nothing Then
                    mSampleTypeParameterProfileAttributes = New SampleTypeParameterProfileAttributes(Me.Session)
                End If
                Return mSampleTypeParameterProfileAttributes
            End Get
        End Property

        ''' <summary>
        ''' Created on first access; only GetAssignableParameterProfiles uses it, to read sample
        ''' context details and filter profiles by context keys.
        ''' </summary>
        Private ReadOnly Property ContextKey As ContextKeys.ContextKey
            Get
                If mContextKey Is Nothing Then
                    mContextKey = New ContextKeys.ContextKey(Me.Session)
                End If
                Return mContextKey
            End Get
        End Property

#End Region

#Region " Interface Implementation "

        ''' <summary>
        ''' Get header information of all children (calculations) of a sample type entry
        ''' </summary>
        ''' <returns>List of Child Items</returns>
        Friend Function GetHeaders(ByVal aSampleTypeId As Decimal?, ByVal aSampleTypeVersion As Decimal?) As IEnumerable(Of ParameterProfileHeaderDTO) Implements ISampleTypeParameterProfiles.GetHeaders
            ' GetSampleType throws a BusinessException when the sample type is missing, so this
            ' method never returns an empty list for an unknown id.
            Dim lSampleType = Me.GetSampleType(aSampleTypeId, aSampleTypeVersion)

            ' When the sample type allows any profile, the link rows are ignored and every active
            ' RndvPp is returned instead.
            If lSampleType.ALLOW_ANY_PP = NullableBool.True Then
                Return GetAllPossibleParameterProfiles()
            End If

            Dim lTempList As New List(Of ParameterProfileHeaderDTO)

            ' A failure to resolve one link is logged and that link skipped, so a single broken
            ' link does not fail the whole header list.
            For Each lRndvStPp In lSampleType.RndvStPp
                Dim lRndvPp As RndvPp = Nothing
                Try
                    ' The third argument is True here, as in GetHeaderRelations, GetFullRelations
                    ' and GetAssignableParameterProfiles; GetAll passes False.
                    lRndvPp = New Navigable.NavigableRndvStPp(Me.Session, lRndvStPp, True).RndvPp
                Catch ee As Exception
                    mLogger.Error("ParameterProfile not found. " & ee.Message)
                End Try

                ' Inactive profiles are dropped here, whereas GetHeaderRelations and GetAll keep
                ' every link whose profile resolves.
                If Not lRndvPp Is Nothing AndAlso lRndvPp.ACTIVE = NullableBool.True Then
                    Dim lNewSampleTypeParameterProfileDTO As New ParameterProfileHeaderDTO
                    CustomMapper.Map(lRndvPp, lNewSampleTypeParameterProfileDTO)
                    lTempList.Add(lNewSampleTypeParameterProfileDTO)
                End If
            Next

            Return lTempList
        End Function

        Friend Function GetFull() As IEnumerable(Of SampleTypeFullDTO) Implements ISampleTypeParameterProfiles.GetFull
            ' Ignores any parent: returns every active sample type mapped through RndvSt_FullDto,
            ' and ToList runs the query at once instead of leaving it deferred.
            Return Me.Session.Context.RndvSt.Where(Function(lUvst) lUvst.ACTIVE = NullableBool.True).Select(CustomMapper.RndvSt_FullDto).ToList
        End Function

        ''' <summary>
        ''' Wrapper used for autocomplete extender
        ''' </summary>
        Friend Function GetHeaderRelations(ByVal aSampleTypeId As Decimal?, ByVal aSampleTypeVersion As Decimal?) As IQueryable(Of SampleTypeParameterProfileHeaderDTO) Implements ISampleTypeParameterProfiles.GetHeaderRelations

            ' Built as an in-memory list and returned AsQueryable, so any further LINQ on the
            ' result runs in memory, not against the database.
            Dim lResult As New List(Of SampleTypeParameterProfileHeaderDTO)

            Dim lSampleTypeParamaterProfiles = Me.GetSampleType(aSampleTypeId, aSampleTypeVersion)

            For Each lSampleTypeParamaterProfile In lSampleTypeParamaterProfiles.RndvStPp
                Dim lNewSampleTypeParameterProfileDTO = New SampleTypeParameterProfileHeaderDTO
                ' The link row's fields are mapped first; the profile's Description is filled in
                ' afterwards from the resolved RndvPp.
                CustomMapper.Map(lSampleTypeParamaterProfile, lNewSampleTypeParameterProfileDTO)

                Dim lRndvPp As RndvPp = Nothing
                Try
                    lRndvPp = New Navigable.NavigableRndvStPp(Me.Session, lSampleTypeParamaterProfile, True).RndvPp
                Catch ee As Exception
                    mLogger.Error("ParameterProfile not found. " & ee.Message)
                End Try

                ' Links with no resolvable profile are omitted; inactive profiles are kept, unlike
                ' GetHeaders.
                If Not lRndvPp Is Nothing Then
                    lNewSampleTypeParameterProfileDTO.Description = lRndvPp.DESCRIPTION
                    lResult.Add(lNewSampleTypeParameterProfileDTO)
                End If
            Next

            Return lResult.AsQueryable
        End Function

        ''' <summary>
        ''' Not bound to the interface by an Implements clause; builds editable full DTOs in
        ''' Position order, with descriptions taken from the linked profile.
        ''' </summary>
        Friend Function GetFullRelations(ByVal aSampleTypeId As Decimal?, ByVal aSampleTypeVersion As Decimal?) As IQueryable(Of SampleTypeParameterProfileFullDTO)
            Dim lSampleType = Me.GetSampleType(aSampleTypeId, aSampleTypeVersion)

            Dim lResult As New List(Of SampleTypeParameterProfileFullDTO)

            For Each lSampleTypeParamaterProfile In lSampleType.RndvStPp
                Dim lNewSampleTypeParameterProfileDTO = New SampleTypeParameterProfileFullDTO
                CustomMapper.Map(lSampleTypeParamaterProfile, lNewSampleTypeParameterProfileDTO)

                ' No Try block here, so an exception from NavigableRndvStPp reaches the caller,
                ' unlike in the other read methods.
                Dim lRndvPp = New Navigable.NavigableRndvStPp(Me.Session, lSampleTypeParamaterProfile, True).RndvPp
                If lRndvPp Is Nothing Then

                    ' Fallback when navigation yields Nothing: the first RndvPp with the same PP
                    ' id, of any version, supplies only the short description; if none exists the
                    ' link is left out.
                    Dim lPP = Me.Session.Context.RndvPp.FirstOrDefault(Function(x) x.PP = lSampleTypeParamaterProfile.PP)

                    If lPP Is Nothing Then
                        Continue For
                    End If

                    lNewSampleTypeParameterProfileDTO.ShortDescription = lPP.SHORT_DESC

                Else
                    lNewSampleTypeParameterProfileDTO.Description = lRndvPp.DESCRIPTION
                    lNewSampleTypeParameterProfileDTO.ShortDescription = lRndvPp.SHORT_DESC
                End If

                ' Attributes are not loaded here; each DTO starts with an empty list.
                lNewSampleTypeParameterProfileDTO.Attributes = New List(Of AttributeDTO)
                ' A PP_Version of -1 marks a link that follows the profile's current version: -1
                ' gives True, while 3 or Nothing gives False. Save reverses this by forcing -1
                ' when the flag is set.
                lNewSampleTypeParameterProfileDTO.UseCurrentVersion = lNewSampleTypeParameterProfileDTO.PP_Version.HasValue AndAlso lNewSampleTypeParameterProfileDTO.PP_Version.Value = -1
                lResult.Add(lNewSampleTypeParameterProfileDTO)
            Next

            ' Sorted by Position so callers get display order regardless of the order of the link
            ' collection.
            Return lResult.OrderBy(Function(aX) aX.Position).AsQueryable
        End Function

        ''' <summary>
        ''' Used for autocomplete extender
        ''' </summary>
        Friend Function GetAssignableParameterProfiles(ByVal aSampleId As Decimal?, ByVal aTaskfilters As List(Of TaskFilterDTO)) As IEnumerable(Of MixedParameterGroupDTO) Implements ISampleTypeParameterProfiles.GetAssignableParameterProfiles
            Dim lSample As SampleSequenceRecord = Session.Context.RndvSc.FindFast(Session.Context, aSampleId)
            Dim lResult As New List(Of MixedParameterGroupDTO)

            ' The check follows FindFast, so an unknown sample id surfaces as a translated
            ' BusinessException rather than a null dereference further down.
            If lSample Is Nothing Then Throw New BusinessException(Me.GetTranslatedException("SampleNotFound"))

            ' The slash entry is added before sorting, so its place in the result depends on where
            ' "/" sorts among the descriptions.
            If ConfigurationSlashTypes.IsEnabled() Then
                lResult.Add(GetSlashParameterProfile())
            End If

            ' Both ST and ST_VERSION must have values on the sample; .Value on an empty Nullable
            ' throws InvalidOperationException.
            Dim lSampleType As SampleTypeRecord = GetSampleType(lSample.ST.Value, lSample.ST_VERSION.Value)
            Dim lContextdetails = ContextKey.GetContextDetails(lSample)

            ' Uses the sample's own ALLOW_ANY_PP flag, not the sample type's as GetHeaders does;
            ' every active profile is then filtered against the sample type and the sample's
            ' context details.
            If lSample.ALLOW_ANY_PP = NullableBool.True Then
                lResult.AddRange(ContextKey.ApplyContextKeyFilters(GetAllPossibleAsignableParameterProfiles().ToList, lSampleType, lContextdetails))

                Return (lResult.OrderBy(Function(x) x.Description))
            End If

            ' Only links that pass the same context-key filters are considered.
            For Each lRndvStPp In ContextKey.ApplyContextKeyFilters(lSampleType.RndvStPp.ToList, lSampleType, lContextdetails)
                Dim lRndvPp As RndvPp = Nothing
                ' A positive PP_VERSION pins one profile version, so the navigation property is
                ' read directly; zero, -1 (current version) or Nothing go through
                ' NavigableRndvStPp to resolve the version.
                If lRndvStPp.PP_VERSION > 0 Then
                    lRndvPp = lRndvStPp.RndvPp
                Else
                    lRndvPp = New Navigable.NavigableRndvStPp(Me.Session, lRndvStPp, True).RndvPp
                End If

                ' Unresolved links are logged with id and version and skipped; there is no Try
                ' here, so exceptions from NavigableRndvStPp still reach the caller.
                If lRndvPp Is Nothing Then
                    mLogger.Error(String.Format("ParameterProfile with ID '{0}' and version '{1}' not found.", lRndvStPp.PP, lRndvStPp.PP_VERSION))
                    Continue For
                End If

                Dim lNewSampleTypeParameterProfileDTO As New MixedParameterGroupDTO
                CustomMapper.Map(lRndvPp, lNewSampleTypeParameterProfileDTO)
                lResult.Add(lNewSampleTypeParameterProfileDTO)
            Next

            ' OrderBy is deferred over the in-memory list and sorts by Description when the caller
            ' enumerates it.
            Return (lResult.OrderBy(Function(x) x.Description))
        End Function

        ''' <summary>
        ''' Used for cascading dropdown list
        ''' </summary>
        Friend Function GetAll(ByVal aSampleTypeId As Decimal?, ByVal aSampleTypeVersion As Decimal?) As IQueryable(Of ParameterProfileHeaderDTO) Implements ISampleTypeParameterProfiles.GetAll
            ' Throws when the sample type is missing, as in the other read methods.
            Dim lSampleType = Me.GetSampleType(aSampleTypeId, aSampleTypeVersion)

            Dim lResult As New List(Of ParameterProfileHeaderDTO)

            For Each lSampleTypeParameterProfile In lSampleType.RndvStPp
                Dim lRndvPp As RndvPp = Nothing
                Try
                    ' Here the third argument is False; any link whose profile resolves is
                    ' returned, active or not.
                    lRndvPp = New Navigable.NavigableRndvStPp(Me.Session, lSampleTypeParameterProfile, False).RndvPp
                Catch ee As Exception
                    mLogger.Error("ParameterProfile not found. " & ee.Message)
                End Try

                If Not lRndvPp Is Nothing Then
                    Dim lNewSampleTypeParameterProfileDTO As New ParameterProfileHeaderDTO
                    CustomMapper.Map(lRndvPp, lNewSampleTypeParameterProfileDTO)
                    ' Sequence comes from the link, not the profile, so two links to the same
                    ' profile give two entries that differ in Sequence.
                    lNewSampleTypeParameterProfileDTO.Sequence = lSampleTypeParameterProfile.SEQ
                    lResult.Add(lNewSampleTypeParameterProfileDTO)
                End If
            Next

            Return lResult.AsQueryable()
        End Function

        ''' <summary>
        ''' Used by service
        ''' </summary>
        Friend Sub Update(ByVal aNewParameterProfiles As List(Of SampleTypeParameterProfileFullDTO),
                           ByVal aOldParameterProfiles As List(Of SampleTypeParameterProfileFullDTO),
                           ByVal aParentId As Decimal?,
                           ByVal aParentVersion As Decimal?)

            ' The order matters: new items get sequences, then positions, then all positions are
            ' verified. The comparison below sees this normalised list, so a position-only
            ' correction already counts as a difference.
            SequenceCalculator.AssignSequenceToNewItems(aNewParameterProfiles.ToEnumerable) 'Assign new sequence to all newly added items.
            SequenceCalculator.AssignPositionToNewItems(aNewParameterProfiles.ToEnumerable) 'Assign position to all newly added items.
            SequenceCalculator.VerifyAndUpdatePositions(aNewParameterProfiles.ToEnumerable, True) 'Verify the positions of items and update rest of items to correct positions

            ' When the comparer finds no differences, Save is skipped and nothing in the context
            ' changes.
            Dim lCompObject = CompareObjectsUtils.GetObjectComparer.Compare(aNewParameterProfiles, aOldParameterProfiles)

            If lCompObject.Differences.Any Then
                ' Save removes matched items from aOldParameterProfiles, so after this call the
                ' caller's old list holds only the items that were deleted.
                Save(aNewParameterProfiles, aOldParameterProfiles, aParentId, aParentVersion)
            End If
        End Sub

        ''' <summary>
        ''' Adds one new RndvStPp per DTO under aParentVersion, with an inserted WHAT code; unlike
        ''' AddParameterProfile it sets no audit description and writes no attributes.
        ''' </summary>
        Friend Sub InsertParameterProfiles(ByVal aParameterProfiles As List(Of SampleTypeParameterProfileFullDTO), ByVal aParentVersion As Decimal?)
            For Each lNewParamterProfile In aParameterProfiles
                Dim lRndvLm = New RndvStPp
                CustomMapper.Map(lNewParamterProfile, lRndvLm)

                ' aParentVersion must have a value; .Value on an empty Nullable throws.
                lRndvLm.VERSION = aParentVersion.Value
                lRndvLm.WHAT = What.ParameterProfileInserted.ToString

                Session.Context.RndvStPp.AddFast(Session.Context, lRndvLm)
            Next
        End Sub

        ''' <summary>
        ''' When the sample type has a context, each profile must have Context 0 or that same
        ''' context. For example, with context 5, profiles with 0 and 5 pass and one with 7 throws;
        ''' with no context, nothing is checked.
        ''' </summary>
        Friend Sub ValidateParameterProfiles(ByVal aSampleTypeContext As Decimal?, ByVal aParameterProfiles As List(Of SampleTypeParameterProfileFullDTO))
            If aSampleTypeContext.HasValue Then
                If aParameterProfiles.Any(Function(x) x.Context <> 0 AndAlso x.Context <> aSampleTypeContext.Value) Then
                    Throw New BusinessException(GetTranslatedException("ParameterProfileContext"))
                End If
            End If
        End Sub

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Built fresh on each call from fixed values; it is not read from the database.
        ''' </summary>
        Private Function GetSlashParameterProfile() As MixedParameterGroupDTO
            Dim lSlash = New MixedParameterGroupDTO With {
                              .Description = "/",
                              .Position = 0,
                              .ParameterProfileId = -6,
                              .ParameterProfileVersion = 0,
                              .ConfirmAssign = NullableBool.True,
                              .StatusAllowModify = AllowModify.Yes
                          }

            Return lSlash
        End Function

        ''' <summary>
        ''' Save (Add or Update or Delete)
        ''' </summary>
        Private Sub Save(ByVal aNewParameterProfiles As IEnumerable(Of SampleTypeParameterProfileFullDTO),
                           ByVal aOldParameterProfiles As ICollection(Of SampleTypeParameterProfileFullDTO),
                           ByVal aParentId As Decimal?,
                           ByVal aParentVersion As Decimal?)

            ' For each new item: normalise the version flag, find its old counterpart, look up the
            ' database row, drop the counterpart from the old list, then add or update.
            For Each lNewParameterProfile In aNewParameterProfiles
                ' Keeps PP_Version in line with UseCurrentVersion before matching and saving; a -1
                ' with the flag False is left unchanged.
                If lNewParameterProfile.UseCurrentVersion AndAlso lNewParameterProfile.PP_Version <> -1 Then
                    lNewParameterProfile.PP_Version = -1
                End If

                ' The DTO is read through IHasContextKeys to supply the five context keys to
                ' FindFast.
                Dim lHasContextKeys As IHasContextKeys = lNewParameterProfile

                ' All ten fields must match; PP_Version and Position are not among them, so a
                ' change to either still pairs the item with its old counterpart. .Value on ST,
                ' Version, PP or Sequence throws if either side lacks a value; Update has already
                ' given new items a sequence.
                Dim lOldSampleTypeParameterProfile = aOldParameterProfiles.FirstOrDefault(Function(aX) aX.ST.Value = lNewParameterProfile.ST.Value _
                                                                          AndAlso aX.Version.Value = lNewParameterProfile.Version.Value _
                                                                          AndAlso aX.PP.Value = lNewParameterProfile.PP.Value _
                                                                          AndAlso aX.Sequence.Value = lNewParameterProfile.Sequence.Value _
                                                                          AndAlso aX.Context = lNewParameterProfile.Context _
                                                                          AndAlso aX.CONTEXT_KEY1 = lNewParameterProfile.CONTEXT_KEY1 _
                                                                          AndAlso aX.CONTEXT_KEY2 = lNewParameterProfile.CONTEXT_KEY2 _
                                                                          AndAlso aX.CONTEXT_KEY3 = lNewParameterProfile.CONTEXT_KEY3 _
                                                                          AndAlso aX.CONTEXT_KEY4 = lNewParameterProfile.CONTEXT_KEY4 _
                                                                          AndAlso aX.CONTEXT_KEY5 = lNewParameterProfile.CONTEXT_KEY5)

                ' The row is looked up under aParentId and aParentVersion, not the DTO's own ST
                ' and Version.
                Dim lItemFromDb As RndvStPp = Session.Context.RndvStPp.FindFast(Session.Context, aParentId, aParentVersion, lNewParameterProfile.PP, lNewParameterProfile.Context, lHasContextKeys.CONTEXT_KEY1, lHasContextKeys.CONTEXT_KEY2, lHasContextKeys.CONTEXT_KEY3, lHasContextKeys.CONTEXT_KEY4, lHasContextKeys.CONTEXT_KEY5, lNewParameterProfile.Sequence)
                ' Removing the matched old item leaves only unmatched items for the delete loop
                ' below.
                If Not lOldSampleTypeParameterProfile Is Nothing Then
                    aOldParameterProfiles.Remove(lOldSampleTypeParameterProfile)
                End If

                ' The database row decides between add and update, so an item with no old
                ' counterpart but an existing row is updated against a DTO mapped from that row.
                Me.AddOrUpdate(lNewParameterProfile, lOldSampleTypeParameterProfile, lItemFromDb, aParentId, aParentVersion)
            Next

            ' Items still in the old list have no new counterpart; their rows are removed if they
            ' still exist.
            For Each lOldSampleTypePpParam In aOldParameterProfiles
                ' Pairs the database row with the old DTO's attributes so both are at hand after
                ' the row is removed.
                Dim lOldFromDabase = New With {.lItemFromDatabase = Session.Context.RndvStPp.FindFast(Session.Context, aParentId, aParentVersion, lOldSampleTypePpParam.PP, lOldSampleTypePpParam.Context, lOldSampleTypePpParam.CONTEXT_KEY1, lOldSampleTypePpParam.CONTEXT_KEY2, lOldSampleTypePpParam.CONTEXT_KEY3, lOldSampleTypePpParam.CONTEXT_KEY4, lOldSampleTypePpParam.CONTEXT_KEY5, lOldSampleTypePpParam.Sequence),
                                               .lAttributes = lOldSampleTypePpParam.Attributes}

                If Not lOldFromDabase.lItemFromDatabase Is Nothing Then
                    ' The audit WHAT and description are set before Remove, so the removed row
                    ' carries the remove action.
                    AddContextDescription(lOldFromDabase.lItemFromDatabase, lOldSampleTypePpParam, AuditActions.Remove)
                    Session.Context.RndvStPp.Remove(lOldFromDabase.lItemFromDatabase)

                    If Not lOldFromDabase.lAttributes Is Nothing AndAlso lOldFromDabase.lAttributes.Any Then
                        ' An empty new list against the old attributes makes the helper treat
                        ' every old attribute as removed.
                        Attributes.Update(New List(Of AttributeDTO), lOldFromDabase.lAttributes.ToList, lOldFromDabase.lItemFromDatabase)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Add or update
        ''' </summary>
        Private Sub AddOrUpdate(ByVal aNewParameterProfile As SampleTypeParameterProfileFullDTO, ByVal aOldParameterProfile As SampleTypeParameterProfileFullDTO, ByVal aItemFromDb As RndvStPp, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

            ' With no row for the key, a new row is added; otherwise the existing row is updated.
            If aItemFromDb Is Nothing Then
                AddParameterProfile(aNewParameterProfile, aParentId, aParentVersion)
            Else
                UpdateParameterProfile(aNewParameterProfile, aOldParameterProfile, aItemFromDb)
            End If
        End Sub

        Private Sub UpdateParameterProfile(ByVal aNewParameterProfile As SampleTypeParameterProfileFullDTO, ByVal aOldParameterProfile As SampleTypeParameterProfileFullDTO, ByVal aItemFromDb As RndvStPp)
            ' The new DTO is compared with the old DTO when there is one, otherwise with a DTO
            ' mapped from the database row.
            Dim lCompObject = CompareObjectsUtils.GetObjectComparer(GetType(SampleTypeParameterProfileFullDTO))

            Dim lDto As New SampleTypeParameterProfileFullDTO
            If Not aOldParameterProfile Is Nothing Then
                lDto = aOldParameterProfile
            Else
                CustomMapper.Map(aItemFromDb, lDto)
            End If

            Dim lOldDict As New Dictionary(Of String, Object)

            Dim lChanges = lCompObject.Compare(aNewParameterProfile, lDto)


            ' When nothing differs, only the attribute sync and the audit below run.
            If lChanges.Differences.Any Then
                'Copy aItemFromdb to a new variable before we update it.
                Dim lOldItemFromDb = New SampleTypeParameterProfileFullDTO
                ' Snapshot of the current row; only the detected differences are then copied onto
                ' it, so fields the request did not change keep their database values.
                CustomMapper.Map(aItemFromDb, lOldItemFromDb)

                'Actually set the values to create the audit.
                SetObjectDifferenceOnly(lChanges, lOldItemFromDb)


                ' An Undefined inherit flag is stored as NotSpecified, the same rule
                ' AddParameterProfile applies.
                lOldItemFromDb.InheritAttributes = If(aNewParameterProfile.InheritAttributes = ThreeState.Undefined, ThreeState.NotSpecified, aNewParameterProfile.InheritAttributes)

                ' SEQ is part of the row key used by FindFast, so a sequence change is done as a
                ' copy, a removal and an add rather than in place. For example, a row at SEQ 2
                ' edited to 3 is removed with a sequence-changed WHAT and a new row at 3 is added.
                If lOldItemFromDb.Sequence.Value.CompareTo(aItemFromDb.SEQ) <> 0 Then
                    'add new
                    Dim lNewPpParam = New RndvStPp With {
                    .FREQ_TP = aItemFromDb.FREQ_TP,
                    .FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "sc", aItemFromDb.FREQ_UNIT),
                    .FREQ_VAL = aItemFromDb.FREQ_VAL,
                    .INHERIT_AU = aItemFromDb.INHERIT_AU,
                    .INVERT_FREQ = aItemFromDb.INVERT_FREQ,
                    .LAST_CNT = aItemFromDb.LAST_CNT,
                    .LAST_SCHED = aItemFromDb.LAST_SCHED,
                    .LAST_VAL = aItemFromDb.LAST_VAL,
                    .PP = aItemFromDb.PP, .CONTEXT = aItemFromDb.CONTEXT, .CONTEXT_KEY1 = aItemFromDb.CONTEXT_KEY1, .CONTEXT_KEY2 = aItemFromDb.CONTEXT_KEY2, .CONTEXT_KEY3 = aItemFromDb.CONTEXT_KEY3, .CONTEXT_KEY4 = aItemFromDb.CONTEXT_KEY4, .CONTEXT_KEY5 = aItemFromDb.CONTEXT_KEY5,
                    .PP_VERSION = aItemFromDb.PP_VERSION,
                    .SEQ = aItemFromDb.SEQ,
                    .ST = aItemFromDb.ST,
                    .VERSION = aItemFromDb.VERSION,
                    .POSITION = aItemFromDb.POSITION}

                    'delete old one after that.
                    aItemFromDb.WHAT = What.ParameterProfileSeqChanged.ToString

                    ' The old row is removed only after its values have been copied into
                    ' lNewPpParam.
                    Session.Context.RndvStPp.RemoveFast(Session.Context, aItemFromDb)

                    ' The merged values overwrite the copied fields, SEQ included, so the added
                    ' row gets the new sequence.
                    CustomMapper.Map(lOldItemFromDb, lNewPpParam)
                    ' FREQ_UNIT is forced again after mapping, because the mapping may have
                    ' replaced it.
                    lNewPpParam.FREQ_UNIT = If(lNewPpParam.FREQ_TP = FrequencyType.CountBased, "sc", lNewPpParam.FREQ_UNIT)

                    ' The audit on the added row uses the request DTO's descriptions and context
                    ' keys.
                    AddContextDescription(lNewPpParam, aNewParameterProfile, AuditActions.Update)
                    Session.Context.RndvStPp.AddFast(Session.Context, lNewPpParam)
                Else
                    ' Same sequence: the merged values are written onto the tracked row in place.
                    CustomMapper.Map(lOldItemFromDb, aItemFromDb)
                    aItemFromDb.FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "sc", aItemFromDb.FREQ_UNIT)
                End If
            End If

            ''التأكد من عدم اي تغيير في الاتربيوت سواء اضافة جديد او تعديل باستخدام طريقة الجرد والتفرقة ما بين نتائج الجرد لاي اختلاف بين القركوئست والداتا اللي جابيينها من الداتا بيز
            Dim lRndvPpParam = Session.Context.RndvStPp.FindFast(Session.Context, aNewParameterProfile.ST, aNewParameterProfile.Version, aNewParameterProfile.PP, aNewParameterProfile.Context, aNewParameterProfile.CONTEXT_KEY1, aNewParameterProfile.CONTEXT_KEY2, aNewParameterProfile.CONTEXT_KEY3, aNewParameterProfile.CONTEXT_KEY4, aNewParameterProfile.CONTEXT_KEY5, aNewParameterProfile.Sequence)
            ' The row is looked up again by the DTO's own key and new sequence, so after a
            ' sequence change it finds the added row; Nothing attribute lists count as empty on
            ' both sides.
            Attributes.Update(If(aNewParameterProfile.Attributes Is Nothing, New List(Of AttributeDTO), aNewParameterProfile.Attributes.ToList), If(lDto.Attributes Is Nothing, New List(Of AttributeDTO), lDto.Attributes.ToList), lRndvPpParam)
            ' Runs whether or not differences were found, so every matched row gets an update WHAT
            ' and description built from the baseline DTO.
            AddContextDescription(aItemFromDb, lDto, AuditActions.Update)
        End Sub

        Private Sub AddParameterProfile(ByVal aNewParameterProfile As SampleTypeParameterProfileFullDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            ' The parent sample type supplies defaults: INVERT_FREQ becomes False when Undefined,
            ' and FREQ_TP is taken from it when the request's FrequencyType is 0.
            Dim lUvst = Session.Context.RndvSt.FindFast(Session.Context, aParentId, aParentVersion)
            'add new
            Dim lNewPpParam = New RndvStPp With {.ST = aParentId.Value,
                                             .VERSION = aParentVersion.Value,
                                             .SEQ = aNewParameterProfile.Sequence.Value,
                                             .PP = aNewParameterProfile.PP.Value,
                                             .PP_VERSION = aNewParameterProfile.PP_Version,
                                             .CONTEXT = aNewParameterProfile.Context,
                                             .CONTEXT_KEY1 = aNewParameterProfile.CONTEXT_KEY1,
                                             .CONTEXT_KEY2 = aNewParameterProfile.CONTEXT_KEY2,
                                             .CONTEXT_KEY3 = aNewParameterProfile.CONTEXT_KEY3,
                                             .CONTEXT_KEY4 = aNewParameterProfile.CONTEXT_KEY4,
                                             .CONTEXT_KEY5 = aNewParameterProfile.CONTEXT_KEY5,
                                             .FREQ_UNIT = aNewParameterProfile.FrequencyUnit,
                                             .FREQ_VAL = aNewParameterProfile.FrequencyValue,
                                             .INVERT_FREQ = If(lUvst.INVERT_FREQ <> NullableBool.Undefined, lUvst.INVERT_FREQ, NullableBool.False),
                                             .INHERIT_AU = If(aNewParameterProfile.InheritAttributes = ThreeState.Undefined, ThreeState.NotSpecified, aNewParameterProfile.InheritAttributes),
                                             .FREQ_TP = If(aNewParameterProfile.FrequencyType = 0, lUvst.FREQ_TP, aNewParameterProfile.FrequencyType),
                                             .LAST_SCHED = aNewParameterProfile.LastScheduled,
                                             .LAST_CNT = aNewParameterProfile.LastCount,
                                             .LAST_VAL = aNewParameterProfile.LastValue,
                                             .POSITION = aNewParameterProfile.Position}

            ' Applied after FREQ_TP is defaulted, so a count-based type inherited from the sample
            ' type also forces "sc".
            lNewPpParam.FREQ_UNIT = If(lNewPpParam.FREQ_TP = FrequencyType.CountBased, "sc", lNewPpParam.FREQ_UNIT)
            ' The audit WHAT and description are set before the row is added to the context.
            AddContextDescription(lNewPpParam, aNewParameterProfile, AuditActions.Add)
            Session.Context.RndvStPp.AddFast(Session.Context, lNewPpParam)

            ' Attributes are written only when there are some; each gets the parent id and version
            ' before the update.
            If Not aNewParameterProfile.Attributes Is Nothing AndAlso aNewParameterProfile.Attributes.Any Then
                Dim lAttributes = aNewParameterProfile.Attributes.ToList
                For Each lAttribute In lAttributes
                    lAttribute.ParentId = aParentId
                    lAttribute.ParentVersion = aParentVersion
                Next

                ' The row is fetched back by the same key it was just added under, and the
                ' attribute sync gets an empty old list, so every attribute is handled as new.
                Dim lRndvPpParam = Session.Context.RndvStPp.FindFast(Session.Context, aParentId, aParentVersion, aNewParameterProfile.PP, aNewParameterProfile.Context, aNewParameterProfile.CONTEXT_KEY1, aNewParameterProfile.CONTEXT_KEY2, aNewParameterProfile.CONTEXT_KEY3, aNewParameterProfile.CONTEXT_KEY4, aNewParameterProfile.CONTEXT_KEY5, aNewParameterProfile.Sequence)

                ''التأكد من عدم اي تغيير في الاتربيوت سواء اضافة جديد او تعديل باستخدام طريقة الجرد والتفرقة ما بين نتائج الجرد لاي اختلاف بين القركوئست والداتا اللي جابيينها من الداتا بيز
                Attributes.Update(lAttributes, New List(Of AttributeDTO), lRndvPpParam)
            End If
        End Sub

        ''' <summary>
        ''' Picks the WHAT code from the action and whether the row has a context (0 means none),
        ''' builds the description through SetAuditWhatDescription, then fills it with the
        ''' context-key text.
        ''' </summary>
        Private Sub AddContextDescription(ByVal aRndvStPp As RndvStPp, ByVal aSampleTypeParameterProfileDTO As SampleTypeParameterProfileFullDTO, ByVal aType As AuditActions)
            Dim lAdditionalWhatDescFields = New Dictionary(Of String, Object)
            lAdditionalWhatDescFields.Add("PP_SHORT_DESC", aSampleTypeParameterProfileDTO.ShortDescription)

            If aRndvStPp Is Nothing OrElse aRndvStPp.CONTEXT = 0 Then
                If aType = AuditActions.Add Then
                    aRndvStPp.WHAT = What.ParameterProfileInserted.ToString
                ElseIf aType = AuditActions.Update Then
                    aRndvStPp.WHAT = What.ParameterProfileSeqChanged.ToString
                ElseIf aType = AuditActions.Remove Then
                    aRndvStPp.WHAT = What.ParameterProfileRemoved.ToString
                End If
            Else
                ' Only context rows add the context description to the fields the audit
                ' description can use.
                lAdditionalWhatDescFields.Add("CONTEXT_SHORT_DESC", aSampleTypeParameterProfileDTO.ContextDescription)

                If aType = AuditActions.Add Then
                    aRndvStPp.WHAT = What.ParameterProfileContextInserted.ToString
                ElseIf aType = AuditActions.Update Then
                    aRndvStPp.WHAT = What.ParameterProfileContextSeqChanged.ToString
                ElseIf aType = AuditActions.Remove Then
                    aRndvStPp.WHAT = What.ParameterProfileContextRemoved.ToString
                End If
            End If

            ' The description produced here is used below as a format string, with the joined
            ' context keys as its only argument.
            aRndvStPp.SetAuditWhatDescription(aRndvStPp.WHAT, Me.Session, Nothing, lAdditionalWhatDescFields)

            ' Example: KEY1 "A" with description "Lot", KEY2 "B" without a description and the
            ' rest empty gives ", Lot: A, B".
            Dim lContextKeys = ""
            lContextKeys += GetContextKeyWithDescription(aSampleTypeParameterProfileDTO.CONTEXT_KEY1, aSampleTypeParameterProfileDTO.ContextKey1Description)
            lContextKeys += GetContextKeyWithDescription(aSampleTypeParameterProfileDTO.CONTEXT_KEY2, aSampleTypeParameterProfileDTO.ContextKey2Description)
            lContextKeys += GetContextKeyWithDescription(aSampleTypeParameterProfileDTO.CONTEXT_KEY3, aSampleTypeParameterProfileDTO.ContextKey3Description)
            lContextKeys += GetContextKeyWithDescription(aSampleTypeParameterProfileDTO.CONTEXT_KEY4, aSampleTypeParameterProfileDTO.ContextKey4Description)
            lContextKeys += GetContextKeyWithDescription(aSampleTypeParameterProfileDTO.CONTEXT_KEY5, aSampleTypeParameterProfileDTO.ContextKey5Description)

            aRndvStPp.WHAT_DESCRIPTION = String.Format(aRndvStPp.WHAT_DESCRIPTION, lContextKeys)
        End Sub

        ''' <summary>
        ''' Returns an empty string when the key is null or empty, so unused keys add nothing to the
        ''' joined text.
        ''' </summary>
        Private Function GetContextKeyWithDescription(ByVal aContextKey As String, ByVal aContextKeyDescription As String) As String
            Dim lResult As String = ""
            If Not String.IsNullOrEmpty(aContextKey) Then
                If Not String.IsNullOrEmpty(aContextKeyDescription) Then
                    lResult &= ", " & aContextKeyDescription & ": " & aContextKey
                Else
                    lResult &= ", " & aContextKey
                End If
            End If
            Return lResult
        End Function

        ''' <summary>
        '''  returns count of all possible parameter profiles for a given sample type ids and version
        ''' </summary>
        Private Function GetPpCount(ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?) As Integer
            ' Counts the link rows for one sample type version; both arguments must have values,
            ' since .Value is read inside the query.
            Dim lResult = Session.Context.RndvStPp.Where(Function(x) x.ST = aParentId.Value AndAlso
                                                    x.VERSION = aParentVersion.Value).Count

            Return lResult
        End Function

        ''' <summary>
        ''' Left as a deferred query; GetAssignableParameterProfiles materialises it with ToList.
        ''' Description falls back from DESCRIPTION to SHORT_DESC and then to the PP id as text, and
        ''' SqlFunctions.StringConvert lets that last step run inside the SQL query.
        ''' </summary>
        Private Function GetAllPossibleAsignableParameterProfiles() As IEnumerable(Of MixedParameterGroupDTO)
            Dim lPpList = (Session.Context.RndvPp.Where(Function(lUvpp) lUvpp.ACTIVE = NullableBool.True).
                        Select(Function(lUvpp) New MixedParameterGroupDTO() With {
                            .Context = lUvpp.CONTEXT,
                            .ParameterProfileId = lUvpp.PP,
                            .ParameterProfileVersion = lUvpp.VERSION,
                            .CONTEXT_KEY1 = lUvpp.CONTEXT_KEY1,
                            .CONTEXT_KEY2 = lUvpp.CONTEXT_KEY2,
                            .CONTEXT_KEY3 = lUvpp.CONTEXT_KEY3,
                            .CONTEXT_KEY4 = lUvpp.CONTEXT_KEY4,
                            .CONTEXT_KEY5 = lUvpp.CONTEXT_KEY5,
                            .ShortDescription = lUvpp.SHORT_DESC,
                            .Description = If(String.IsNullOrEmpty(lUvpp.DESCRIPTION), If(String.IsNullOrEmpty(lUvpp.SHORT_DESC), SqlFunctions.StringConvert(CType(lUvpp.PP, Nullable(Of Decimal))), lUvpp.SHORT_DESC), lUvpp.DESCRIPTION),
                            .ConfirmAssign = lUvpp.CONFIRM_ASSIGN,
                            .StatusAllowModify = AllowModify.Yes
                            }))

            Return lPpList
        End Function

        ''' <summary>
        ''' Materialised with ToList; only id, version, context, the five context keys and
        ''' description are filled.
        ''' </summary>
        Private Function GetAllPossibleParameterProfiles() As IEnumerable(Of ParameterProfileFullDTO)
            Dim lPpList = (Session.Context.RndvPp.Where(Function(lUvpp) lUvpp.ACTIVE = NullableBool.True).
                        Select(Function(lUvpp) New ParameterProfileFullDTO() With {
                            .ObjectId = lUvpp.PP,
                            .ObjectVersion = lUvpp.VERSION,
                            .Context = lUvpp.CONTEXT,
                            .CONTEXT_KEY1 = lUvpp.CONTEXT_KEY1,
                            .CONTEXT_KEY2 = lUvpp.CONTEXT_KEY2,
                            .CONTEXT_KEY3 = lUvpp.CONTEXT_KEY3,
                            .CONTEXT_KEY4 = lUvpp.CONTEXT_KEY4,
                            .CONTEXT_KEY5 = lUvpp.CONTEXT_KEY5,
                            .Description = lUvpp.DESCRIPTION
                            })).ToList

            Return lPpList
        End Function

        ''' <summary>
        ''' The single sample-type lookup for this class; it throws a translated BusinessException
        ''' instead of returning Nothing, so callers use the result without a null check.
        ''' </summary>
        Private Function GetSampleType(ByVal aSampleTypeId As Decimal?, ByVal aSampleTypeVersion As Decimal?) As SampleTypeRecord
            Dim lDbSampleType = Session.Context.RndvSt.FindFast(Session.Context, aSampleTypeId, aSampleTypeVersion)
            If lDbSampleType Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SampleTypeNotFound"))
            End If

            Return lDbSampleType
        End Function

#End Region

    End Class
End Namespace
