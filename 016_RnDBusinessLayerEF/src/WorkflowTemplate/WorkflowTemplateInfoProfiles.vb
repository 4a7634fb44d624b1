' Reads and writes the rows that link one workflow template version to its info profiles
' (RndvWfTpIp) and shows them as DTO queries. Each read loads the template through
' GetWorkflowTemplate, walks its RndvWfTpIp collection, maps each row and fills in data from the
' linked RndvIp. Writes start at Update, which checks sequences and compares the new and old
' lists, then calls Save. Save routes each new entry through AddOrUpdate to AddInfoProfile or
' UpdateInfoProfile, then deletes the old entries left unmatched. Attribute rows go to a lazily
' created WorkflowTemplateInfoProfileAttributes, and every change is registered on the shared
' Session.Context; no method here calls SaveChanges.
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Converters
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF.ExtensionMethods
Imports Ninject.Infrastructure.Language

Namespace WorkflowTemplate
  Public Class WorkflowTemplateInfoProfiles
    Inherits BusinessObject
    Implements IWorkflowTemplateInfoProfiles

#Region "Constructor"

    ''' <summary>
    ''' Friend, so only code in this assembly can create it; the session given here is reused by the
    ''' attribute and time zone helpers.
    ''' </summary>
    Friend Sub New(ByVal aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
      MyBase.New(aSession)
    End Sub

#End Region
#Region "Properties"


    ''' <summary>
    ''' Cached helpers that share this object's session, so their changes go onto the same context
    ''' as the link rows.
    ''' </summary>
    Private mWorkflowTemplateInfoProfileAttributes As WorkflowTemplateInfoProfileAttributes
    Private mTimeZone As Timezone.TimeZone

    Private ReadOnly Property Attributes As WorkflowTemplateInfoProfileAttributes
      Get
        ' Created on first use only; a read that never touches attributes never builds the helper.
        If mWorkflowTemplateInfoProfileAttributes Is Nothing Then
          mWorkflowTemplateInfoProfileAttributes = New WorkflowTemplateInfoProfileAttributes(Session)
        End If
        Return mWorkflowTemplateInfoProfileAttributes
      End Get
    End Property

    Private ReadOnly Property TimeZone As Timezone.TimeZone
      Get
        If mTimeZone Is Nothing Then
          mTimeZone = New Timezone.TimeZone(Session)
        End If
        Return mTimeZone
      End Get
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns the info profile definitions linked to the template, not the link rows; each DTO
    ''' carries the link's SEQ as its Sequence.
    ''' </summary>
    Friend Function GetFull(aWorkflowTemplateId As Decimal?, aRequesTemplatetVersion As Decimal?) As IQueryable(Of InfoProfileFullDTO) Implements IWorkflowTemplateInfoProfiles.GetFull
      Return GetInfoProfiles(aWorkflowTemplateId, aRequesTemplatetVersion)
    End Function
    ''' <summary>
    ''' Builds one link DTO per row, sorted by Sequence. A row is skipped when its profile is found
    ''' neither by navigation nor by a direct IP lookup.
    ''' </summary>
    Friend Function GetFullRelations(aWorkflowTemplateId As Decimal?, aWorkflowTemplateVersion As Decimal?) As IQueryable(Of WorkflowTemplateInfoProfileFullDTO) Implements IWorkflowTemplateInfoProfiles.GetFullRelations
      Dim lWorkflowTemplate = GetWorkflowTemplate(aWorkflowTemplateId, aWorkflowTemplateVersion)
      Dim lWorkflowTemplateInfoProfiles = New List(Of WorkflowTemplateInfoProfileFullDTO)
      For Each lItemFromDb In lWorkflowTemplate.RndvWfTpIp
        Dim lWorkflowTemplateInfoProfile = New WorkflowTemplateInfoProfileFullDTO
        CustomMapper.Map(lItemFromDb, lWorkflowTemplateInfoProfile)
        ' Navigation to the linked profile; Nothing sends the code to a plain query on IP.
        Dim lInfoProfile = New Navigable.NavigableRndvWfTpIp(Session, lItemFromDb, True).RndvIp
        If lInfoProfile Is Nothing Then
          ' This fallback matches on IP alone and fills only ShortDescription, so Description and
          ' DisplayTitle keep whatever the mapper gave them.
          Dim lRndvIp = Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = lItemFromDb.IP)
          If lRndvIp Is Nothing Then Continue For
          lWorkflowTemplateInfoProfile.ShortDescription = lRndvIp.SHORT_DESC
        Else
          lWorkflowTemplateInfoProfile.Description = lInfoProfile.DESCRIPTION
          lWorkflowTemplateInfoProfile.ShortDescription = lInfoProfile.SHORT_DESC
          ' Title precedence: the link's own title, then the profile's DSP_TITLE, then its
          ' DESCRIPTION. Example: link title Nothing, DSP_TITLE Nothing, DESCRIPTION "pH" gives
          ' "pH".
          If lWorkflowTemplateInfoProfile.DisplayTitle Is Nothing Then
            If lInfoProfile.DSP_TITLE Is Nothing Then
              lWorkflowTemplateInfoProfile.DisplayTitle = lInfoProfile.DESCRIPTION
            Else
              lWorkflowTemplateInfoProfile.DisplayTitle = lInfoProfile.DSP_TITLE
            End If
          End If
          ' Falls back to the profile's image when the link has none; AddInfoProfile drops a link
          ' image equal to the profile's, and this puts it back on read.
          If lWorkflowTemplateInfoProfile.ImageLink Is Nothing Then
            lWorkflowTemplateInfoProfile.ImageLink = lInfoProfile.IMG_LINK
          End If
        End If
        ' Attributes are not loaded here; callers always get an empty list.
        lWorkflowTemplateInfoProfile.Attributes = New List(Of AttributeDTO)

        ' Translations and localizable properties are read from the DTO only after its
        ' descriptions and title are filled.
        lWorkflowTemplateInfoProfile.Translations = MultiLanguage.GetTranslations(lWorkflowTemplateInfoProfile)

        lWorkflowTemplateInfoProfile.LocalizableProperties = MultiLanguage.GetProperties(lWorkflowTemplateInfoProfile)

        ' An IP_Version of -1 means "use the current version"; Save writes -1 back when the flag
        ' is set. Example: -1 gives True; 3 or Nothing gives False.
        lWorkflowTemplateInfoProfile.UseCurrentVersion = lWorkflowTemplateInfoProfile.IP_Version IsNot Nothing AndAlso lWorkflowTemplateInfoProfile.IP_Version.Value = -1

        lWorkflowTemplateInfoProfiles.Add(lWorkflowTemplateInfoProfile)
      Next
      ' Sorting and AsQueryable run over the in-memory list, so further query operators do not
      ' reach the database.
      Return lWorkflowTemplateInfoProfiles.OrderBy(Function(aX) aX.Sequence).AsQueryable()
    End Function
    ''' <summary>
    ''' A lighter form of GetFullRelations: a missing profile throws InconsistencyException instead
    ''' of being skipped, and the rows stay unsorted.
    ''' </summary>
    Friend Function GetHeaderRelations(aWorkflowTemplateId As Decimal?, aWorkflowTemplateVersion As Decimal?) As IQueryable(Of WorkflowTemplateInfoProfileHeaderDTO) Implements IWorkflowTemplateInfoProfiles.GetHeaderRelations
      Dim lWorkflowTemplate = GetWorkflowTemplate(aWorkflowTemplateId, aWorkflowTemplateVersion)
      Dim lWorkflowTemplateInfoProfiles = New List(Of WorkflowTemplateInfoProfileHeaderDTO)
      For Each lItemFromDb In lWorkflowTemplate.RndvWfTpIp
        Dim lWorkflowTemplateInfoProfile = New WorkflowTemplateInfoProfileHeaderDTO
        CustomMapper.Map(lItemFromDb, lWorkflowTemplateInfoProfile)
        Dim lInfoProfile = New Navigable.NavigableRndvWfTpIp(Session, lItemFromDb, True).RndvIp
        If lInfoProfile Is Nothing Then Throw New InconsistencyException(GetTranslatedException("InfoProfileNotFound"))
        lWorkflowTemplateInfoProfile.Description = lInfoProfile.DESCRIPTION
        lWorkflowTemplateInfoProfiles.Add(lWorkflowTemplateInfoProfile)
      Next

      Return lWorkflowTemplateInfoProfiles.AsQueryable()
    End Function
    Friend Sub Update(aNewInfoProfiles As List(Of WorkflowTemplateInfoProfileFullDTO),
                  aOldInfoProfiles As List(Of WorkflowTemplateInfoProfileFullDTO),
                  aParentId As Decimal?,
                  aParentVersion As Decimal?)
      ' The flag is True when the stored row count for the parent differs from the old list.
      ' Example: 3 rows in the database but 2 old entries gives True.
      SequenceCalculator.VerifyAndUpdateSequences(aNewInfoProfiles.ToEnumerable(), Not GetInfoProfileCount(aParentId, aParentVersion) = aOldInfoProfiles.Count)
      ' Comparing the whole lists first means an unchanged list causes no writes and no audit
      ' entries.
      Dim lDifference = CompareObjectsUtils.GetObjectComparer.Compare(aNewInfoProfiles, aOldInfoProfiles)
      If lDifference.Differences.Any Then
        Save(aNewInfoProfiles, aOldInfoProfiles, aParentId, aParentVersion)
      End If
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Calls .Value on both keys, so a Nothing parent id or version throws
    ''' InvalidOperationException.
    ''' </summary>
    Private Function GetInfoProfileCount(aParentId As Decimal?, aParentVersion As Decimal?) As Integer
      Return Session.Context.RndvWfTpIp.Where(Function(x) x.WF_TP = aParentId.Value AndAlso x.VERSION = aParentVersion.Value).Count()
    End Function

    ''' <summary>
    ''' Copies DTOs as new rows under the given version; only VERSION is overridden, and every other
    ''' field, including IP and SEQ, comes straight from the mapper. Attributes are not touched.
    ''' </summary>
    Friend Sub InsertInfoProfiles(aInfoProfiles As List(Of WorkflowTemplateInfoProfileFullDTO), aParentVersion As Decimal?)
      For Each lProfile In aInfoProfiles
        Dim lDbEntry = New Global.RnD.Model.EF.RndvWfTpIp()
        CustomMapper.Map(lProfile, lDbEntry)
        lDbEntry.VERSION = aParentVersion.Value
        lDbEntry.WHAT = What.RNDVWFTPIP_INSERTED.ToString()

        Dim lShortDescriptions = New Dictionary(Of String, Object)
        lShortDescriptions.Add("IP_SHORT_DESC", lProfile.ShortDescription)
        lDbEntry.SetAuditWhatDescription(lDbEntry.WHAT, Session, Nothing, lShortDescriptions)
        Session.Context.RndvWfTpIp.AddFast(Session.Context, lDbEntry)
      Next
    End Sub
    ''' <summary>
    ''' Builds the audit description dictionary. Both keys are always added, with a Nothing value
    ''' when no profile or step status row is found.
    ''' </summary>
    Private Function GetShortDesc(aRndvWfTpIp As Global.RnD.Model.EF.RndvWfTpIp) As Dictionary(Of String, Object)
      Dim lIpShortDesc As String
      Dim lSsShortDesc As String
      Dim lShortDescriptions = New Dictionary(Of String, Object)
      ' Navigation first, then a direct IP query, the same fallback used in GetFullRelations.
      Dim lInfoProfile = New Navigable.NavigableRndvWfTpIp(Session, aRndvWfTpIp, True).RndvIp
      If lInfoProfile Is Nothing Then
        Dim lRndvIp = Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = aRndvWfTpIp.IP)
        If lRndvIp IsNot Nothing Then
          lIpShortDesc = lRndvIp.SHORT_DESC
        End If
      Else
        lIpShortDesc = lInfoProfile.SHORT_DESC
      End If
      lShortDescriptions.Add("IP_SHORT_DESC", lIpShortDesc)
      ' The step status name follows the same two-step lookup, with STEP_SS converted to a
      ' non-nullable key for the query.
      Dim lStepStatusName = New Navigable.NavigableRndvWfTpIp(Session, aRndvWfTpIp, True).RndvSs
      If lStepStatusName Is Nothing Then
        Dim lRndvSs = Session.Context.RndvSs.FirstOrDefault(Function(x) x.SS = DecimalConverter.ToNotNullable(aRndvWfTpIp.STEP_SS))
        If lRndvSs IsNot Nothing Then
          lSsShortDesc = lRndvSs.NAME
        End If
      Else
        lSsShortDesc = lStepStatusName.NAME
      End If
      lShortDescriptions.Add("SS_SHORT_DESC", lSsShortDesc)
      Return lShortDescriptions
    End Function
    Private Sub Save(aNewInfoProfiles As IEnumerable(Of WorkflowTemplateInfoProfileFullDTO),
                   aOldInfoProfiles As ICollection(Of WorkflowTemplateInfoProfileFullDTO),
                   aParentId As Decimal?,
                   aParentVersion As Decimal?)
      'Add/Update Objects
      For Each lNewInfoProfile In aNewInfoProfiles
        ' Normalises the flag into the stored value, so UseCurrentVersion = True always saves
        ' IP_Version = -1.
        If lNewInfoProfile.UseCurrentVersion AndAlso (lNewInfoProfile.IP_Version Is Nothing OrElse lNewInfoProfile.IP_Version.Value <> -1) Then lNewInfoProfile.IP_Version = -1
        ' Old entries match on WF_TP, Version, IP and Sequence. A moved entry therefore has no
        ' match, and its old copy is left for the delete loop.
        Dim lOldInfoProfile = aOldInfoProfiles.FirstOrDefault(Function(aX) aX.WF_TP.Equals(lNewInfoProfile.WF_TP) AndAlso
                                                                           aX.Version.Equals(lNewInfoProfile.Version) AndAlso
                                                                           aX.IP.Equals(lNewInfoProfile.IP) AndAlso
                                                                           aX.Sequence.Equals(lNewInfoProfile.Sequence))
        ' The stored row is looked up by the new entry's key. If the sequence changed, no row
        ' exists at the new key and the entry is inserted as a new row.
        Dim lItemFromDb = Session.Context.RndvWfTpIp.FindFast(Session.Context, aParentId, aParentVersion, lNewInfoProfile.IP, lNewInfoProfile.Sequence)
        ' Removes the match from the caller's collection, so after the loop it holds only entries
        ' to delete; the caller's list is changed.
        If lOldInfoProfile IsNot Nothing Then aOldInfoProfiles.Remove(lOldInfoProfile)
        AddOrUpdate(lNewInfoProfile, lOldInfoProfile, lItemFromDb, aParentId, aParentVersion)
      Next
      'Delete Objects
      For Each lDeletedInfoProfile In (From lItemOfNew In aOldInfoProfiles
                                       Select lItemFromDatabase = Session.Context.RndvWfTpIp.FindFast(Session.Context, aParentId, aParentVersion, lItemOfNew.IP, lItemOfNew.Sequence),
                                              lAttributes = lItemOfNew.Attributes)
        ' An old entry with no stored row has nothing to delete.
        If lDeletedInfoProfile.lItemFromDatabase Is Nothing Then Continue For
        ' WHAT and the audit description are set before Remove, so the row carries the deleted
        ' marker and the names of its profile and step status.
        lDeletedInfoProfile.lItemFromDatabase.WHAT = What.RNDVWFTPIP_DELETED.ToString()
        lDeletedInfoProfile.lItemFromDatabase.SetAuditWhatDescription(lDeletedInfoProfile.lItemFromDatabase.WHAT, Session, Nothing, GetShortDesc(lDeletedInfoProfile.lItemFromDatabase))
        Session.Context.RndvWfTpIp.Remove(lDeletedInfoProfile.lItemFromDatabase)
        If Not lDeletedInfoProfile.lAttributes Is Nothing AndAlso lDeletedInfoProfile.lAttributes.Any() Then
          ' Passing an empty new list against the old attributes makes the helper treat every
          ' attribute of the removed profile as deleted.
          Attributes.Update(New List(Of AttributeDTO), lDeletedInfoProfile.lAttributes.ToList(), lDeletedInfoProfile.lItemFromDatabase)
        End If
      Next
    End Sub
    Private Sub AddOrUpdate(aNewInfoProfile As WorkflowTemplateInfoProfileFullDTO,
                            aOldInfoProfile As WorkflowTemplateInfoProfileFullDTO,
                            aItemFromDb As Global.RnD.Model.EF.RndvWfTpIp,
                            aParentId As Decimal?,
                            aParentVersion As Decimal?)

      ' Whether the row exists, not whether an old DTO matched, decides between insert and update.
      If aItemFromDb Is Nothing Then
        AddInfoProfile(aNewInfoProfile, aParentId, aParentVersion)
      Else
        UpdateInfoProfile(aNewInfoProfile, aOldInfoProfile, aItemFromDb)
      End If

      ' Runs for both inserts and updates, after the row work is done.
      MultiLanguage.UpdateTranslations(aNewInfoProfile)
    End Sub

    ''' <summary>
    ''' Requires IP, IP_Version and Sequence to have values, or .Value throws. NotSet three-state
    ''' values are stored as No, and a Nothing FrequencyUnit becomes an empty string.
    ''' </summary>
    Private Sub AddInfoProfile(aNewInfoProfile As WorkflowTemplateInfoProfileFullDTO, aParentId As Decimal?, aParentVersion As Decimal?)
      Dim lRndvWfTp = Session.Context.RndvWfTp.FindFast(Session.Context, aParentId, aParentVersion)
      Dim lNewDbEntry = New Global.RnD.Model.EF.RndvWfTpIp() With {
          .WF_TP = aParentId.Value,
          .VERSION = aParentVersion.Value,
          .IP = aNewInfoProfile.IP.Value,
          .FREQ_TP = aNewInfoProfile.FrequencyType,
          .FREQ_UNIT = If(aNewInfoProfile.FrequencyUnit Is Nothing, String.Empty, aNewInfoProfile.FrequencyUnit),
          .FREQ_VAL = aNewInfoProfile.FrequencyValue,
          .LAST_CNT = aNewInfoProfile.LastCount,
          .LAST_SCHED = aNewInfoProfile.LastScheduled,
          .LAST_VAL = aNewInfoProfile.LastValue,
          .IP_VERSION = aNewInfoProfile.IP_Version.Value,
          .SEQ = aNewInfoProfile.Sequence.Value,
          .STEP_SS = aNewInfoProfile.StepStatus,
          .INHERIT_AU = If(aNewInfoProfile.InheritAttributes = ThreeState.NotSet, ThreeState.No, aNewInfoProfile.InheritAttributes),
          .IS_PROTECTED = If(aNewInfoProfile.IsProtected = ThreeState.NotSet, ThreeState.No, aNewInfoProfile.IsProtected),
          .IMG_LINK = aNewInfoProfile.ImageLink
      }
      ' A time-based schedule with no last scheduled time starts at the current client time zone
      ' time.
      If lNewDbEntry.FREQ_TP = FrequencyType.TimeBased Then
        lNewDbEntry.LAST_SCHED = If(lNewDbEntry.LAST_SCHED.HasValue, lNewDbEntry.LAST_SCHED, TimeZone.ClientTimeZoneNow())
      End If
      Dim lRndvIp = New Navigable.NavigableRndvWfTpIp(Session, lNewDbEntry, True).RndvIp
      ' Keeps IMG_LINK only when it overrides the profile's image; an equal link is stored as
      ' Nothing.
      If Not lRndvIp Is Nothing AndAlso Not lNewDbEntry.IMG_LINK Is Nothing AndAlso lNewDbEntry.IMG_LINK.Equals(lRndvIp.IMG_LINK) Then
        lNewDbEntry.IMG_LINK = Nothing
      End If

      lNewDbEntry.WHAT = What.RNDVWFTPIP_INSERTED.ToString()
      ' The audit dictionary is built from the new row's IP and STEP_SS through GetShortDesc.
      Dim lShortDescriptions = GetShortDesc(lNewDbEntry)

      lNewDbEntry.SetAuditWhatDescription(lNewDbEntry.WHAT, Session, Nothing, lShortDescriptions)
      ' Count-based frequencies always store the unit "rq", whatever unit was sent; this is set
      ' after the audit description is built.
      lNewDbEntry.FREQ_UNIT = If(lNewDbEntry.FREQ_TP = FrequencyType.CountBased, "rq", lNewDbEntry.FREQ_UNIT)
      Session.Context.RndvWfTpIp.AddFast(Session.Context, lNewDbEntry)

      ' Each attribute gets the parent id and version, then the row just added is found again by
      ' key and passed as owner, with an empty old list, so every attribute is inserted.
      If Not aNewInfoProfile.Attributes Is Nothing AndAlso aNewInfoProfile.Attributes.Any() Then
        Dim lAttributes = aNewInfoProfile.Attributes.ToList()
        For Each lOneAttribute In lAttributes
          lOneAttribute.ParentId = aParentId
          lOneAttribute.ParentVersion = aParentVersion
        Next
        Dim lItemFromDbEntry As Global.RnD.Model.EF.RndvWfTpIp = Session.Context.RndvWfTpIp.FindFast(Session.Context, aParentId, aParentVersion, aNewInfoProfile.IP, aNewInfoProfile.Sequence)
        Attributes.Update(lAttributes, New List(Of AttributeDTO), lItemFromDbEntry)
      End If
    End Sub

    Private Sub UpdateInfoProfile(aNewInfoProfile As WorkflowTemplateInfoProfileFullDTO, aOldInfoProfile As WorkflowTemplateInfoProfileFullDTO, aItemFromDb As Global.RnD.Model.EF.RndvWfTpIp)
      ' The old DTO is the caller's matched entry, or, when none matched, the stored row mapped
      ' into a fresh DTO.
      Dim lDifference = CompareObjectsUtils.GetObjectComparer(GetType(WorkflowTemplateInfoProfileFullDTO))
      Dim lOldInfoProfileDto = New WorkflowTemplateInfoProfileFullDTO
      If Not aOldInfoProfile Is Nothing Then
        lOldInfoProfileDto = aOldInfoProfile
      Else
        CustomMapper.Map(aItemFromDb, lOldInfoProfileDto)
      End If
      Dim lShortDescriptions = New Dictionary(Of String, Object)
      ' When the comparison finds differences, they are applied to a DTO mapped from the current
      ' row, and the three-state flags are then normalised from the new entry.
      Dim lResults = lDifference.Compare(aNewInfoProfile, lOldInfoProfileDto)
      If lResults.Differences.Any Then
        Dim lInfoProfileDTO = New WorkflowTemplateInfoProfileFullDTO
        CustomMapper.Map(aItemFromDb, lInfoProfileDTO)
        lResults.SetObjectDifferenceOnly(lInfoProfileDTO)
        lInfoProfileDTO.InheritAttributes = If(aNewInfoProfile.InheritAttributes = ThreeState.NotSet, ThreeState.No, aNewInfoProfile.InheritAttributes)
        lInfoProfileDTO.IsProtected = If(aNewInfoProfile.IsProtected = ThreeState.NotSet, ThreeState.No, aNewInfoProfile.IsProtected)
        ' Sequence is part of the row's key (FindFast takes IP and Sequence), so a new sequence
        ' removes the row and adds a copy instead of changing the key in place. Example: SEQ 2
        ' moved to 5.
        If Not lInfoProfileDTO.Sequence.Value = aItemFromDb.SEQ Then
          ' The copy takes every stored field except SEQ, which comes from mapping the updated DTO
          ' onto it below.
          Dim lNewDbEntry = New Global.RnD.Model.EF.RndvWfTpIp() With {
                .FREQ_TP = aItemFromDb.FREQ_TP,
                .FREQ_UNIT = aItemFromDb.FREQ_UNIT,
                .FREQ_VAL = aItemFromDb.FREQ_VAL,
                .INHERIT_AU = aItemFromDb.INHERIT_AU,
                .IP = aItemFromDb.IP,
                .IP_VERSION = aItemFromDb.IP_VERSION,
                .STEP_SS = aItemFromDb.STEP_SS,
                .IS_PROTECTED = aItemFromDb.IS_PROTECTED,
                .IMG_LINK = aItemFromDb.IMG_LINK,
                .LAST_CNT = aItemFromDb.LAST_CNT,
                .LAST_SCHED = aItemFromDb.LAST_SCHED,
                .LAST_VAL = aItemFromDb.LAST_VAL,
                .WF_TP = aItemFromDb.WF_TP,
                .VERSION = aItemFromDb.VERSION}
          ' Marked as updated before RemoveFast so the removed row carries an update marker rather
          ' than a deletion.
          aItemFromDb.WHAT = What.RNDVWFTPIP_UPDATED.ToString()
          Session.Context.RndvWfTpIp.RemoveFast(Session.Context, aItemFromDb)

          CustomMapper.Map(lInfoProfileDTO, lNewDbEntry)
          If lNewDbEntry.FREQ_TP = FrequencyType.TimeBased Then
            lNewDbEntry.LAST_SCHED = If(lNewDbEntry.LAST_SCHED.HasValue, lNewDbEntry.LAST_SCHED, TimeZone.ClientTimeZoneNow())
          End If
          lNewDbEntry.FREQ_UNIT = If(lNewDbEntry.FREQ_TP = FrequencyType.CountBased, "rq", lNewDbEntry.FREQ_UNIT)
          lNewDbEntry.WHAT = What.RNDVWFTPIP_UPDATED.ToString()
          lShortDescriptions.Clear()
          lShortDescriptions.Add("IP_SHORT_DESC", aNewInfoProfile.ShortDescription)
          lNewDbEntry.SetAuditWhatDescription(lNewDbEntry.WHAT, Session, Nothing, lShortDescriptions)
          Session.Context.RndvWfTpIp.AddFast(Session.Context, lNewDbEntry)
        Else
          ' Same sequence: the changes are mapped onto the tracked row in place, with the
          ' count-based unit rule applied.
          CustomMapper.Map(lInfoProfileDTO, aItemFromDb)
          aItemFromDb.FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "rq", aItemFromDb.FREQ_UNIT)
        End If
      End If
      ' Looks up by the new entry's key, so after a sequence move the attributes attach to the
      ' newly added row.
      Dim lItemFromDbEntry As Global.RnD.Model.EF.RndvWfTpIp = Session.Context.RndvWfTpIp.FindFast(Session.Context, aNewInfoProfile.WF_TP, aNewInfoProfile.Version, aNewInfoProfile.IP, aNewInfoProfile.Sequence)
      ' Nothing attribute lists are passed as empty lists, so a missing side counts as "no
      ' attributes".
      Attributes.Update(If(Not aNewInfoProfile.Attributes Is Nothing, aNewInfoProfile.Attributes.ToList(), New List(Of AttributeDTO)), If(Not lOldInfoProfileDto.Attributes Is Nothing, lOldInfoProfileDto.Attributes.ToList(), New List(Of AttributeDTO)), lItemFromDbEntry)
      ' The original row's audit is always set here, whether or not anything changed, using the
      ' old entry's short description.
      aItemFromDb.WHAT = What.RNDVWFTPIP_UPDATED.ToString()
      lShortDescriptions.Clear()
      lShortDescriptions.Add("IP_SHORT_DESC", lOldInfoProfileDto.ShortDescription)
      aItemFromDb.SetAuditWhatDescription(aItemFromDb.WHAT, Session, Nothing, lShortDescriptions)
    End Sub
    ''' <summary>
    ''' Next free sequence: the highest SEQ among tracked local rows and database rows for the
    ''' parent, plus one, or 1 when there are none. Example: SEQs 1, 2 and 4 give 5.
    ''' </summary>
    Private Function GetSequenceNumber(aParentId As Decimal?, aParentVersion As Decimal?) As Decimal
      Dim lMaxSeq As Decimal
      Dim lInfoProfilesFromDB As List(Of Global.RnD.Model.EF.RndvWfTpIp) = Session.Context.RndvWfTpIp.Local.Where(Function(aX) aX.WF_TP = aParentId.Value AndAlso
                                                                                                                    aX.VERSION = aParentVersion.Value).ToList()
      ' A row that is both tracked and stored is counted twice, which leaves the maximum
      ' unchanged.
      lInfoProfilesFromDB.AddRange(Session.Context.RndvWfTpIp.Where(
                                 Function(aX) aX.WF_TP = aParentId.Value AndAlso
                                              aX.VERSION = aParentVersion.Value).ToList())
      If Not lInfoProfilesFromDB.Any Then
        lMaxSeq = 1
      Else
        lMaxSeq = lInfoProfilesFromDB.Select(Function(aX) aX.SEQ).Max() + 1
      End If
      Return lMaxSeq
    End Function

    Private Function GetInfoProfiles(aWorkflowTemplateId As Decimal?, aRequesTemplatetVersion As Decimal?) As IQueryable(Of InfoProfileFullDTO)
      Dim lWorkflowTemplate = GetWorkflowTemplate(aWorkflowTemplateId, aRequesTemplatetVersion)
      Dim lInfoProfileList = New List(Of InfoProfileFullDTO)
      For Each lItemFromDb In lWorkflowTemplate.RndvWfTpIp
        Dim lInfoProfile = New Navigable.NavigableRndvWfTpIp(Session, lItemFromDb, True).RndvIp
        ' Unlike GetFullRelations, a link whose profile cannot be navigated to throws instead of
        ' being skipped.
        If lInfoProfile Is Nothing Then Throw New InconsistencyException(GetTranslatedException("InfoProfileNotFound"))
        Dim lInfoProfileDto = New InfoProfileFullDTO
        CustomMapper.Map(lInfoProfile, lInfoProfileDto)
        ' Overwrites the profile's own Sequence with the link's SEQ, so the order reflects the
        ' template.
        lInfoProfileDto.Sequence = lItemFromDb.SEQ
        lInfoProfileList.Add(lInfoProfileDto)
      Next
      Return lInfoProfileList.AsQueryable()
    End Function
    ''' <summary>
    ''' Shared entry point of all three reads; an unknown id and version pair throws
    ''' BusinessException before any row is mapped.
    ''' </summary>
    Private Function GetWorkflowTemplate(aWorkflowTemplateId As Decimal?, aVersion As Decimal?) As Global.RnD.Model.EF.RndvWfTp
      Dim lItemFromDb = Session.Context.RndvWfTp.FindFast(Session.Context, aWorkflowTemplateId, aVersion)
      If lItemFromDb Is Nothing Then Throw New BusinessException(GetTranslatedException("WorkflowTemplateNotFound"))
      Return lItemFromDb
    End Function

#End Region
  End Class
End Namespace
