' Reads and writes the links between a worksheet type version and its info profiles, and turns
' them into DTOs for callers. The read methods load the worksheet type row, walk its link rows and
' fill each DTO from the linked info profile. Writes go through Update, which numbers the new
' items, compares the new list with the old one and calls Save only when they differ. Save sends
' each new item to AddOrUpdate, then deletes the old items that no new item matched. Attribute and
' time-zone helpers are created lazily and share this object's Session.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Common
Imports KellermanSoftware.CompareNetObjects
Imports Ninject.Infrastructure.Language
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.EF.Navigability

Namespace WorksheetType
    Public Class WorksheetTypeInfoProfiles
        Inherits BusinessObject
        Implements IWorksheetTypeInfoProfiles

        ''' <summary>
        ''' Created on first use by the Attributes property. It handles the attribute rows of each
        ''' link that is added, updated or deleted here.
        ''' </summary>
        Private mWorksheetTypeInfoProfileAttributes As WorksheetTypeInfoProfileAttributes
        ''' <summary>
        ''' Created on first use by the TimeZone property. It supplies the client-time-zone "now"
        ''' used as the default LAST_SCHED for time-based links.
        ''' </summary>
        Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone

        ''' <summary>
        ''' Only code in the same assembly can create this object. Every query and change it makes
        ''' runs through the session passed to the base class.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' It gets Worksheet type info profiles based upon the id of the Worksheet Type and version.
        ''' </summary>
        ''' <param name="aWorksheetTypeId">the id of the worksheet type</param>
        ''' <param name="aRequesTemplatetVersion">the version of the worksheet type</param>
        ''' <returns>all worksheet type info profiles</returns>
        <ExecOrderAspect(FirstInCall:=True)>
        <LogAspect(True)>
        <ActivityContextAspect()>
        <LoggingAspect(LogArgsResult:=True)>
        <SessionAspect()>
        <ErrorHandlingAspect()>
        Friend Function GetFull(aWorksheetTypeId As Decimal?, aRequesTemplatetVersion As Decimal?) As IQueryable(Of InfoProfileFullDTO) Implements IWorksheetTypeInfoProfiles.GetFull
            ' Returns info profile DTOs, not link DTOs. Each DTO's Sequence is replaced with the
            ' link's SEQ, so a caller can tell apart two links to the same info profile.
            Return GetInfoProfiles(aWorksheetTypeId, aRequesTemplatetVersion)
        End Function

        ''' <summary>
        ''' It gets worksheets type info profile based upon the id of 
        ''' the Worksheet Type and version
        ''' </summary>
        ''' <param name="aWorksheetTypeId">the id of the worksheet type</param>
        ''' <param name="aWorksheetTypeVersion">the version of the worksheet type</param>
        ''' <returns>all worksheet type info profiles</returns>
        <ExecOrderAspect(FirstInCall:=True)>
        <LogAspect(True)>
        <ActivityContextAspect()>
        <LoggingAspect(LogArgsResult:=True)>
        <SessionAspect()>
        <ErrorHandlingAspect()>
        Friend Function GetFullRelations(aWorksheetTypeId As Decimal?, aWorksheetTypeVersion As Decimal?) As IQueryable(Of WorksheetTypeInfoProfileFullDTO) Implements IWorksheetTypeInfoProfiles.GetFullRelations
            ' Throws a BusinessException when no worksheet type matches the id and version, so the
            ' loop below always has a parent row.
            Dim lWorksheetType As RndvWt = GetWorksheetType(aWorksheetTypeId, aWorksheetTypeVersion)
            Dim lInfoProfiles As New List(Of WorksheetTypeInfoProfileFullDTO)
            For Each lWorksheetTypeInfoProfile As RndvWtIp In lWorksheetType.RndvWtIp
                Dim lInfoProfileAsWorksheetTypeInfoProfile As New WorksheetTypeInfoProfileFullDTO()
                ' The link's own values (sequence, position, overrides such as DisplayTitle and
                ' ImageLink) are copied first. The info profile's values below only fill what this
                ' mapping left empty.
                CustomMapper.Map(lWorksheetTypeInfoProfile, lInfoProfileAsWorksheetTypeInfoProfile)
                ' The linked info profile is resolved through the navigable wrapper. When that
                ' gives Nothing, the code falls back to a plain lookup by IP alone, which ignores
                ' the IP version.
                Dim lInfoProfile As RndvIp = New Navigable.NavigableRndvWtIp(Session, lWorksheetTypeInfoProfile, True).RndvIp
                If lInfoProfile Is Nothing Then
                    ' Fallback path: only ShortDescription is filled here. Description,
                    ' DisplayTitle and ImageLink keep whatever the link row mapped.
                    Dim lInfoProfileDTO = Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = lWorksheetTypeInfoProfile.IP)
                    ' When no info profile with this IP exists at all, the link is left out of the
                    ' result, not reported as an error.
                    If lInfoProfileDTO Is Nothing Then Continue For
                    lInfoProfileAsWorksheetTypeInfoProfile.ShortDescription = lInfoProfileDTO.SHORT_DESC
                Else
                    lInfoProfileAsWorksheetTypeInfoProfile.Description = lInfoProfile.DESCRIPTION
                    lInfoProfileAsWorksheetTypeInfoProfile.ShortDescription = lInfoProfile.SHORT_DESC
                    ' Display title order: the link's own title, then the info profile's
                    ' DSP_TITLE, then its DESCRIPTION. For example, a link with no title pointing
                    ' at a profile with DSP_TITLE Nothing and DESCRIPTION "Weekly" shows "Weekly".
                    If lInfoProfileAsWorksheetTypeInfoProfile.DisplayTitle Is Nothing Then
                        If lInfoProfile.DSP_TITLE Is Nothing Then
                            lInfoProfileAsWorksheetTypeInfoProfile.DisplayTitle = lInfoProfile.DESCRIPTION
                        Else
                            lInfoProfileAsWorksheetTypeInfoProfile.DisplayTitle = lInfoProfile.DSP_TITLE
                        End If
                    End If
                    ' AddInfoProfile stores IMG_LINK as Nothing when it equals the info profile's
                    ' link, so here the profile's image is used whenever the link has none.
                    If lInfoProfileAsWorksheetTypeInfoProfile.ImageLink Is Nothing Then
                        lInfoProfileAsWorksheetTypeInfoProfile.ImageLink = lInfoProfile.IMG_LINK
                    End If
                End If
                ' Attributes are not loaded by this method. Callers get an empty list, not
                ' Nothing.
                lInfoProfileAsWorksheetTypeInfoProfile.Attributes = New List(Of AttributeDTO)
                ' Translations and localizable properties are read only after all descriptive
                ' fields are set, because they are taken from the finished DTO.
                lInfoProfileAsWorksheetTypeInfoProfile.Translations = MultiLanguage.GetTranslations(lInfoProfileAsWorksheetTypeInfoProfile)
                lInfoProfileAsWorksheetTypeInfoProfile.LocalizableProperties = MultiLanguage.GetProperties(lInfoProfileAsWorksheetTypeInfoProfile)
                ' An IP_Version of -1 means the link follows the current version of the info
                ' profile. Save turns UseCurrentVersion back into -1 on the way in.
                lInfoProfileAsWorksheetTypeInfoProfile.UseCurrentVersion = lInfoProfileAsWorksheetTypeInfoProfile.IP_Version IsNot Nothing AndAlso lInfoProfileAsWorksheetTypeInfoProfile.IP_Version = -1
                lInfoProfiles.Add(lInfoProfileAsWorksheetTypeInfoProfile)
            Next
            ' Sorted by Position, so the order a caller sees is the display order and not the
            ' order of the link rows.
            Return lInfoProfiles.OrderBy(Function(aX) aX.Position).AsQueryable()
        End Function

        ''' <summary>
        ''' It gets worksheet relations (IPs) based upon the id of the worksheet type and its version.
        ''' </summary>
        ''' <param name="aWorksheetTypeId">the id of the worksheet type.</param>
        ''' <param name="aWorksheetTypeVersion">the version of the worksheet type.</param>
        ''' <returns>all worksheet type relations.</returns>
        <ExecOrderAspect(FirstInCall:=True)>
        <LogAspect(True)>
        <ActivityContextAspect()>
        <LoggingAspect(LogArgsResult:=True)>
        <SessionAspect()>
        <ErrorHandlingAspect()>
        Friend Function GetHeaderRelations(aWorksheetTypeId As Decimal?, aWorksheetTypeVersion As Decimal?) As IQueryable(Of WorksheetTypeInfoProfileHeaderDTO) Implements IWorksheetTypeInfoProfiles.GetHeaderRelations
            ' Throws a BusinessException when the worksheet type is missing.
            Dim lWorksheetType As RndvWt = GetWorksheetType(aWorksheetTypeId, aWorksheetTypeVersion)
            Dim lInfoProfiles As New List(Of WorksheetTypeInfoProfileHeaderDTO)
            For Each lWorksheetTypeInfoProfile As RndvWtIp In lWorksheetType.RndvWtIp
                Dim lInfoProfileAsWorksheetTypeInfoProfile As New WorksheetTypeInfoProfileHeaderDTO()
                CustomMapper.Map(lWorksheetTypeInfoProfile, lInfoProfileAsWorksheetTypeInfoProfile)
                ' Unlike GetFullRelations, there is no fallback lookup by IP here.
                Dim lInfoProfile As RndvIp = New Navigable.NavigableRndvWtIp(Session, lWorksheetTypeInfoProfile, True).RndvIp
                If lInfoProfile Is Nothing Then
                    ' A link whose info profile cannot be resolved fails the whole call, instead
                    ' of being skipped.
                    Throw New InconsistencyException(GetTranslatedException("InfoProfileNotFound"))
                End If
                lInfoProfileAsWorksheetTypeInfoProfile.Description = lInfoProfile.DESCRIPTION
                lInfoProfiles.Add(lInfoProfileAsWorksheetTypeInfoProfile)
            Next
            ' Returned in link-row order. No sorting by Position is done here.
            Return lInfoProfiles.AsQueryable()
        End Function

        ''' <summary>
        ''' Updates worksheet type info profiles.
        ''' </summary>
        ''' <param name="aNewInfoProfiles">list of worksheet type info profile after update.</param>
        ''' <param name="aOldInfoProfiles">list of worksheet type info profile before update.</param>
        ''' <param name="aParentId">identification for worksheet type.</param>
        ''' <param name="aParentVersion">version for worksheet type.</param>
        <ExecOrderAspect(FirstInCall:=True)>
        <LogAspect(True)>
        <ActivityContextAspect()>
        <LoggingAspect(LogArgsResult:=True)>
        <SessionAspect()>
        <ErrorHandlingAspect()>
        Friend Sub Update(
                         aNewInfoProfiles As List(Of WorksheetTypeInfoProfileFullDTO),
                         aOldInfoProfiles As List(Of WorksheetTypeInfoProfileFullDTO),
                         aParentId As Decimal?, aParentVersion As Decimal?)
            ' Sequences and positions must be given to new items before the comparison below.
            ' Otherwise brand-new items without numbers would reach Save, where AddInfoProfile
            ' reads Sequence.Value.
            SequenceCalculator.AssignSequenceToNewItems(aNewInfoProfiles.AsEnumerable())
            SequenceCalculator.AssignPositionToNewItems(aNewInfoProfiles.ToEnumerable())
            ' Positions are checked and renumbered after the new items get theirs, so the compared
            ' list already holds the final order.
            SequenceCalculator.VerifyAndUpdatePositions(aNewInfoProfiles.ToEnumerable(), True)
            ' The whole new list is compared with the old one. When nothing differs, including
            ' after the numbering above, no database work happens at all.
            Dim lInfoProfilesDiff As ComparisonResult = CompareObjectsUtils.GetObjectComparer().Compare(aNewInfoProfiles, aOldInfoProfiles)
            If lInfoProfilesDiff.Differences.Any Then
                Save(aNewInfoProfiles, aOldInfoProfiles, aParentId, aParentVersion)
            End If
        End Sub


        ''' <summary>
        ''' Adds one new link row per DTO, mapped as it stands. The VERSION always comes from
        ''' aParentVersion, while the other key values come from the DTO's mapped values.
        ''' aParentVersion must have a value, or .Value throws.
        ''' </summary>
        Friend Sub InsertInfoProfiles(aInfoProfiles As List(Of WorksheetTypeInfoProfileFullDTO), aParentVersion As Decimal?)
            For Each lInfoProfile As WorksheetTypeInfoProfileFullDTO In aInfoProfiles
                Dim lAddedItem = New RndvWtIp()
                CustomMapper.Map(lInfoProfile, lAddedItem)
                lAddedItem.VERSION = aParentVersion.Value
                ' Each insert is audited as a header add, with the info profile's short
                ' description as the audit detail.
                lAddedItem.WHAT = What.HDR_ADD.ToString
                Dim lAuditDescription As New Dictionary(Of String, Object)
                lAuditDescription.Add("IP_SHORT_DESC", lInfoProfile.ShortDescription)
                lAddedItem.SetAuditWhatDescription(lAddedItem.WHAT, Session, Nothing, lAuditDescription)
                Session.Context.RndvWtIp.AddFast(Session.Context, lAddedItem)
            Next
        End Sub

        ''' <summary>
        ''' Saves info profiles to db.
        ''' </summary>
        ''' <param name="aNewInfoProfiles">list of worksheet type info profile after update.</param>
        ''' <param name="aOldInfoProfiles">list of worksheet type info profile before update.</param>
        ''' <param name="aParentId">parent id for worksheet type.</param>
        ''' <param name="aParentVersion">version for worksheet type.</param>
        Private Sub Save(
                         aNewInfoProfiles As IEnumerable(Of WorksheetTypeInfoProfileFullDTO),
                         aOldInfoProfiles As ICollection(Of WorksheetTypeInfoProfileFullDTO),
                         aParentId As Decimal?, aParentVersion As Decimal?)
            'add update item
            For Each lNewInfoProfile In aNewInfoProfiles
                ' UseCurrentVersion wins over whatever IP_Version the caller sent. For example,
                ' UseCurrentVersion True with IP_Version 3 is stored as -1.
                If lNewInfoProfile.UseCurrentVersion AndAlso (lNewInfoProfile.IP_Version Is Nothing OrElse lNewInfoProfile.IP_Version <> -1) Then
                    lNewInfoProfile.IP_Version = -1
                End If
                ' An old item counts as the same item only when WT, Version, IP and Sequence all
                ' match. The same IP at a new sequence has no old match.
                Dim lOldInfoProfile As WorksheetTypeInfoProfileFullDTO = aOldInfoProfiles.FirstOrDefault(Function(aX) aX.WT.Equals(lNewInfoProfile.WT) AndAlso
                                                                                                                      aX.Version.Equals(lNewInfoProfile.Version) AndAlso
                                                                                                                      aX.IP.Equals(lNewInfoProfile.IP) AndAlso
                                                                                                                      aX.Sequence.Equals(lNewInfoProfile.Sequence))
                ' The database row is looked up with the parent id and version passed in, not the
                ' DTO's WT and Version. AddOrUpdate decides between add and update from this row,
                ' not from lOldInfoProfile.
                Dim lItemFromDb As RndvWtIp = Session.Context.RndvWtIp.FindFast(Session.Context,
                                                                                aParentId, aParentVersion, lNewInfoProfile.IP, lNewInfoProfile.Sequence)
                ' This removes matched items from the caller's old list, so afterwards it holds
                ' only the items that are absent from the new list. The delete loop below depends
                ' on that.
                If lOldInfoProfile IsNot Nothing Then aOldInfoProfiles.Remove(lOldInfoProfile)
                ' A new item whose database row exists but has no old DTO is still updated.
                ' UpdateInfoProfile then uses the database row as the "before" state.
                AddOrUpdate(lNewInfoProfile, lOldInfoProfile, lItemFromDb, aParentId, aParentVersion)
            Next
            'delete item
            For Each lOldInfoProfile In aOldInfoProfiles.Select(Function(lOldInfoProfileItem) New With {.lItemFromDatabase = Session.Context.RndvWtIp.FindFast(Session.Context, aParentId,
                                                                                                                                            aParentVersion,
                                                                                                                                            lOldInfoProfileItem.IP, lOldInfoProfileItem.Sequence),
                                                                                                         .lAttributes = lOldInfoProfileItem.Attributes})
                ' Old items whose row is already gone are skipped, so deleting twice does nothing.
                If lOldInfoProfile.lItemFromDatabase IsNot Nothing Then
                    'we have already filtered out the only the hidden data are send to the UI
                    'so all the items missing from the request shall be deleted
                    ''just if the info profile was not already deleted
                    lOldInfoProfile.lItemFromDatabase.WHAT = What.HDR_DEL_NCA.ToString
                    ' The audit detail needs the info profile's short description. It uses the
                    ' same navigable-then-IP fallback as GetFullRelations.
                    Dim lAuditDescription As New Dictionary(Of String, Object)
                    Dim lInfoProfileAsRelation As RndvIp = New Navigable.NavigableRndvWtIp(Session, lOldInfoProfile.lItemFromDatabase, True).RndvIp
                    Dim lShortDescription As String
                    If lInfoProfileAsRelation Is Nothing Then
                        Dim lInfoProfileAsIP = Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = lOldInfoProfile.lItemFromDatabase.IP)
                        ' When the info profile cannot be found at all, the loop moves to the next
                        ' item before Remove is reached. That link row stays in the database, but
                        ' its WHAT is already set to HDR_DEL_NCA.
                        If lInfoProfileAsIP Is Nothing Then Continue For
                        lShortDescription = lInfoProfileAsIP.SHORT_DESC
                    Else
                        lShortDescription = lInfoProfileAsRelation.SHORT_DESC
                    End If
                    lAuditDescription.Add("IP_SHORT_DESC", lShortDescription)
                    lOldInfoProfile.lItemFromDatabase.SetAuditWhatDescription(lOldInfoProfile.lItemFromDatabase.WHAT, Session, Nothing, lAuditDescription)
                    Session.Context.RndvWtIp.Remove(lOldInfoProfile.lItemFromDatabase)
                    ' Attributes of a deleted link are removed by passing an empty new list
                    ' against the old attributes.
                    If lOldInfoProfile.lAttributes IsNot Nothing AndAlso lOldInfoProfile.lAttributes.Any Then
                        Attributes.Update(New List(Of AttributeDTO), lOldInfoProfile.lAttributes.ToList(), lOldInfoProfile.lItemFromDatabase)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds or updates an info profile.
        ''' </summary>
        ''' <param name="aNewInfoProfile">the info profile dto to be saved.</param>
        ''' <param name="aOldInfoProfile">the old info profile dto.</param>
        ''' <param name="aItemFromDb">the item stored in the database.</param>
        ''' <param name="aParentId">identification for worksheet type.</param>
        ''' <param name="aParentVersion">version for worksheet type.</param>
        Private Sub AddOrUpdate(aNewInfoProfile As WorksheetTypeInfoProfileFullDTO, _
                                aOldInfoProfile As WorksheetTypeInfoProfileFullDTO,
                                aItemFromDb As RndvWtIp, aParentId As Decimal?, aParentVersion As Decimal?)
            ' The choice depends only on whether the row exists in the database. For example, an
            ' item the client believes is new, but whose WT/version/IP/sequence row already
            ' exists, is updated.
            If aItemFromDb Is Nothing Then
                AddInfoProfile(aNewInfoProfile, aParentId, aParentVersion)
            Else
                UpdateInfoProfile(aNewInfoProfile, aOldInfoProfile, aItemFromDb)
            End If
            'update info profiles translations
            MultiLanguage.UpdateTranslations(aNewInfoProfile)
        End Sub

        ''' <summary>
        ''' Builds the new row field by field from the DTO. IP, IP_Version and Sequence must have
        ''' values, or .Value throws. Sequence is set by Update's numbering for new items.
        ''' </summary>
        Private Sub AddInfoProfile(aNewInfoProfile As WorksheetTypeInfoProfileFullDTO, aParentId As Decimal?, aParentVersion As Decimal?)
            Dim lItemFromDb As RndvWt = Session.Context.RndvWt.FindFast(Session.Context, aParentId, aParentVersion)
            Dim lNewItem As RndvWtIp = New RndvWtIp With {
                .WT = aParentId.Value,
                .VERSION = aParentVersion.Value,
                .IP = aNewInfoProfile.IP.Value,
                .FREQ_TP = aNewInfoProfile.FrequencyType,
                .FREQ_UNIT = If(aNewInfoProfile.FrequencyUnit IsNot Nothing, aNewInfoProfile.FrequencyUnit, String.Empty),
                .FREQ_VAL = aNewInfoProfile.FrequencyValue,
                .INVERT_FREQ = NullableBool.Undefined,
                .LAST_CNT = aNewInfoProfile.LastCount,
                .LAST_SCHED = aNewInfoProfile.LastScheduled,
                .LAST_VAL = aNewInfoProfile.LastValue,
                .IP_VERSION = aNewInfoProfile.IP_Version.Value,
                .SEQ = aNewInfoProfile.Sequence.Value,
                .HIDDEN = aNewInfoProfile.IsHidden,
                .INHERIT_AU = If(aNewInfoProfile.InheritAttributes = ThreeState.Undefined, ThreeState.Undefined, aNewInfoProfile.InheritAttributes),
                .IS_PROTECTED = If(aNewInfoProfile.IsProtected = ThreeState.Undefined, ThreeState.Undefined, aNewInfoProfile.IsProtected),
                .IMG_LINK = aNewInfoProfile.ImageLink,
                .POSITION = aNewInfoProfile.Position
            }
            ' A time-based link with no last-scheduled date starts from the current time in the
            ' client's time zone.
            If lNewItem.FREQ_TP = FrequencyType.TimeBased Then
                ''apply time-zone conversion
                lNewItem.LAST_SCHED = If(lNewItem.LAST_SCHED.HasValue, lNewItem.LAST_SCHED, TimeZone.ClientTimeZoneNow())
            End If
            Dim lInfoProfile As RndvIp = New Navigable.NavigableRndvWtIp(Session, lNewItem, True).RndvIp
            ' Compared with the info profile resolved for the new row. An image link equal to the
            ' profile's own is dropped, so the link keeps only real overrides and the readers fall
            ' back to the profile's image.
            If lInfoProfile IsNot Nothing AndAlso lNewItem.IMG_LINK IsNot Nothing AndAlso lNewItem.IMG_LINK.Equals(lInfoProfile.IMG_LINK) Then
                lNewItem.IMG_LINK = Nothing
            End If
            lNewItem.WHAT = What.HDR_ADD.ToString
            Dim lAuditDescription As New Dictionary(Of String, Object)
            lAuditDescription.Add("IP_SHORT_DESC", aNewInfoProfile.ShortDescription)
            lNewItem.SetAuditWhatDescription(lNewItem.WHAT, Session, Nothing, lAuditDescription)

            ' Count-based links always get the unit "rq", whatever unit the client sent. This runs
            ' after the audit call above.
            lNewItem.FREQ_UNIT = If(lNewItem.FREQ_TP = FrequencyType.CountBased, "rq", lNewItem.FREQ_UNIT)
            Session.Context.RndvWtIp.AddFast(Session.Context, lNewItem)
            ' Attributes are saved only after the link row is added, because Attributes.Update
            ' needs that row.
            If aNewInfoProfile.Attributes IsNot Nothing AndAlso aNewInfoProfile.Attributes.Any Then
                Dim lAttributes = aNewInfoProfile.Attributes.ToList()
                For Each lAttribute In lAttributes
                    ' Each attribute DTO is set to point at the parent worksheet type id and
                    ' version before it is saved.
                    lAttribute.ParentId = aParentId
                    lAttribute.ParentVersion = aParentVersion
                Next
                ' The row just added is looked up again by parent id, version, IP and sequence,
                ' and passed as the owner of the attributes. The old-attribute list is empty
                ' because everything here is new.
                Dim lWorksheetTypeInfoProfile = Session.Context.RndvWtIp.FindFast(Session.Context, aParentId, aParentVersion, aNewInfoProfile.IP, aNewInfoProfile.Sequence)
                Attributes.Update(lAttributes, New List(Of AttributeDTO), lWorksheetTypeInfoProfile)
            End If
        End Sub

        Private Sub UpdateInfoProfile(aNewInfoProfile As WorksheetTypeInfoProfileFullDTO, aOldInfoProfile As WorksheetTypeInfoProfileFullDTO, aItemFromDb As RndvWtIp)
            ' The comparer is built for the full link DTO type, so only the fields that type's
            ' comparison sees count as changes.
            Dim lObjectComparer = CompareObjectsUtils.GetObjectComparer(GetType(WorksheetTypeInfoProfileFullDTO))
            Dim lOldInfoProfileConverted As New WorksheetTypeInfoProfileFullDTO
            ' The "before" state is the caller's old DTO when there is one. Otherwise it is the
            ' current database row mapped into a DTO.
            If aOldInfoProfile IsNot Nothing Then
                lOldInfoProfileConverted = aOldInfoProfile
            Else
                CustomMapper.Map(aItemFromDb, lOldInfoProfileConverted)
            End If
            Dim lAuditDescription = New Dictionary(Of String, Object)
            Dim lResult As ComparisonResult = lObjectComparer.Compare(aNewInfoProfile, lOldInfoProfileConverted)
            If lResult.Differences.Any Then
                ' The new values start from the database row, and only the differences found are
                ' applied on top. Fields that did not change keep their stored values.
                Dim lNewItem As New WorksheetTypeInfoProfileFullDTO
                CustomMapper.Map(aItemFromDb, lNewItem)
                lResult.SetObjectDifferenceOnly(lNewItem)
                ' InheritAttributes and IsProtected are always taken from the new DTO, whether or
                ' not the comparison reported them.
                lNewItem.InheritAttributes = If(aNewInfoProfile.InheritAttributes = ThreeState.Undefined, ThreeState.Undefined, aNewInfoProfile.InheritAttributes)
                lNewItem.IsProtected = If(aNewInfoProfile.IsProtected = ThreeState.Undefined, ThreeState.Undefined, aNewInfoProfile.IsProtected)
                ' The sequence is one of the values rows are looked up by, so a sequence change is
                ' handled as a delete and re-insert, not an edit. For example, moving from SEQ 2
                ' to SEQ 5 removes the (WT, VERSION, IP, 2) row and adds a (WT, VERSION, IP, 5)
                ' row.
                If lNewItem.Sequence.Value <> aItemFromDb.SEQ Then
                    'delete and insert operation
                    Dim lAddedItem = New RndvWtIp With {
                        .FREQ_TP = aItemFromDb.FREQ_TP,
                        .FREQ_UNIT = aItemFromDb.FREQ_UNIT,
                        .FREQ_VAL = aItemFromDb.FREQ_VAL,
                        .HIDDEN = aItemFromDb.HIDDEN,
                        .INHERIT_AU = aItemFromDb.INHERIT_AU,
                        .INVERT_FREQ = aItemFromDb.INVERT_FREQ,
                        .IP = aItemFromDb.IP,
                        .IP_VERSION = aItemFromDb.IP_VERSION,
                        .IS_PROTECTED = aItemFromDb.IS_PROTECTED,
                        .IMG_LINK = aItemFromDb.IMG_LINK,
                        .LAST_CNT = aItemFromDb.LAST_CNT,
                        .LAST_SCHED = aItemFromDb.LAST_SCHED,
                        .LAST_VAL = aItemFromDb.LAST_VAL,
                        .WT = aItemFromDb.WT,
                        .VERSION = aItemFromDb.VERSION,
                        .POSITION = aItemFromDb.POSITION}
                    ' The removed row is marked as an update, not a delete, so the pair is audited
                    ' as one change.
                    aItemFromDb.WHAT = What.HDR_UPD.ToString
                    Session.Context.RndvWtIp.RemoveFast(Session.Context, aItemFromDb)

                    ' The DTO's values, including the new sequence, are mapped over the copied
                    ' fields.
                    CustomMapper.Map(lNewItem, lAddedItem)
                    If lAddedItem.FREQ_TP = FrequencyType.TimeBased Then
                        ''apply time-zone conversion
                        lAddedItem.LAST_SCHED = If(lAddedItem.LAST_SCHED.HasValue, lAddedItem.LAST_SCHED, TimeZone.ClientTimeZoneNow())
                    End If
                    ' The same time-zone default and "rq" rule as AddInfoProfile are applied
                    ' again, because the mapped values may have changed FREQ_TP or cleared
                    ' LAST_SCHED.
                    lAddedItem.FREQ_UNIT = If(lAddedItem.FREQ_TP = FrequencyType.CountBased, "rq", lAddedItem.FREQ_UNIT)
                    lAddedItem.WHAT = What.HDR_UPD.ToString
                    lAuditDescription.Clear()
                    lAuditDescription.Add("IP_SHORT_DESC", aNewInfoProfile.ShortDescription)
                    lAddedItem.SetAuditWhatDescription(lAddedItem.WHAT, Session, Nothing, lAuditDescription)

                    Session.Context.RndvWtIp.AddFast(Session.Context, lAddedItem)
                Else
                    ' Same sequence: the stored row is edited in place, and the count-based unit
                    ' rule is applied afterwards.
                    CustomMapper.Map(lNewItem, aItemFromDb)
                    aItemFromDb.FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "rq", aItemFromDb.FREQ_UNIT)
                End If
            End If
            ' The row is looked up again by the new DTO's WT, Version, IP and Sequence, so
            ' attributes go to the re-inserted row after a sequence change.
            Dim lID = Session.Context.RndvWtIp.FindFast(Session.Context, aNewInfoProfile.WT, aNewInfoProfile.Version, aNewInfoProfile.IP, aNewInfoProfile.Sequence)
            ' Attributes are compared even when the link itself did not change. A missing list on
            ' either side counts as empty.
            Attributes.Update(If(aNewInfoProfile.Attributes IsNot Nothing, aNewInfoProfile.Attributes.ToList, New List(Of AttributeDTO)),
                                If(aOldInfoProfile IsNot Nothing AndAlso aOldInfoProfile.Attributes IsNot Nothing, aOldInfoProfile.Attributes.ToList(), New List(Of AttributeDTO)),
                              lID)

            ' The original row is always audited as an update, with the short description from the
            ' "before" state, including when it was removed above.
            aItemFromDb.WHAT = What.HDR_UPD.ToString
            lAuditDescription.Clear()
            lAuditDescription.Add("IP_SHORT_DESC", lOldInfoProfileConverted.ShortDescription)
            aItemFromDb.SetAuditWhatDescription(aItemFromDb.WHAT, Session, Nothing, lAuditDescription)
        End Sub

        ''' <summary>
        ''' It gets the next sequence number for an info profile.
        ''' </summary>
        ''' <param name="aParentId">the id of the worksheet type.</param>
        ''' <param name="aParentVersion">the version of the worksheet type.</param>
        ''' <returns>the highest sequence number in use plus one.</returns>
        <ExecOrderAspect(FirstInCall:=True)>
        <LogAspect(True)>
        <ActivityContextAspect()>
        <LoggingAspect(LogArgsResult:=True)>
        <SessionAspect()>
        <ErrorHandlingAspect()>
        Private Function GetSequenceNumber(aParentId As Decimal?, aParentVersion As Decimal?) As Decimal
            ' Tracked rows are included, so links added but not yet saved in this session count
            ' too. A row can appear in both lists, but that does not change the maximum.
            Dim lLocalAddedItems = Session.Context.RndvWtIp.Local.Where(Function(aX) aX.WT = aParentId.Value AndAlso aX.VERSION = aParentVersion.Value).ToList()
            lLocalAddedItems.AddRange(Session.Context.RndvWtIp.Where(Function(aX) aX.WT = aParentId.Value AndAlso aX.VERSION = aParentVersion.Value).ToList)
            ' A worksheet type version with no links starts at 1. Otherwise the result is the
            ' highest SEQ plus one, for example SEQ values 1 and 3 give 4.
            If lLocalAddedItems.Any = False Then Return 1
            Return lLocalAddedItems.Select(Function(aX) aX.SEQ).Max() + 1
        End Function

        Private Function GetInfoProfiles(aWorksheetTypeId As Decimal?, aRequesTemplatetVersion As Decimal?) As IQueryable(Of InfoProfileFullDTO)
            Dim lWorksheetType As RndvWt = GetWorksheetType(aWorksheetTypeId, aRequesTemplatetVersion)
            Dim lInfoProfiles As New List(Of InfoProfileFullDTO)
            For Each lWorksheetTypeInfoProfile As RndvWtIp In lWorksheetType.RndvWtIp
                ' Throws when a link's info profile cannot be resolved, as GetHeaderRelations
                ' does.
                Dim lInfoProfile As RndvIp = New Navigable.NavigableRndvWtIp(Session, lWorksheetTypeInfoProfile, True).RndvIp
                If lInfoProfile Is Nothing Then Throw New InconsistencyException(GetTranslatedException("InfoProfileNotFound"))
                Dim lInfoProfileAsInfoProfile As New InfoProfileFullDTO()
                ' The DTO is filled from the info profile row. The link's SEQ then replaces the
                ' sequence, so two links to one profile stay distinct.
                CustomMapper.Map(lInfoProfile, lInfoProfileAsInfoProfile)
                lInfoProfileAsInfoProfile.Sequence = lWorksheetTypeInfoProfile.SEQ
                lInfoProfiles.Add(lInfoProfileAsInfoProfile)
            Next
            Return lInfoProfiles.AsQueryable()
        End Function


        Private Function GetWorksheetType(aWorksheetTypeId As Decimal?, aRequestTypeVersion As Decimal?) As RndvWt
            ' Finds the worksheet type by id and version. The readers rely on the exception below
            ' instead of checking for Nothing.
            Dim lWorksheetType = Session.Context.RndvWt.FindFast(Session.Context, aWorksheetTypeId, aRequestTypeVersion)
            If lWorksheetType Is Nothing Then Throw New BusinessException(GetTranslatedException("WorksheetTypeNotFound"))
            Return lWorksheetType
        End Function

        ''' <summary>
        ''' Created once per object on first use and shared by every save path here.
        ''' </summary>
        Private ReadOnly Property Attributes As WorksheetTypeInfoProfileAttributes
            Get
                If mWorksheetTypeInfoProfileAttributes Is Nothing Then
                    mWorksheetTypeInfoProfileAttributes = New WorksheetTypeInfoProfileAttributes(Session)
                End If
                Return mWorksheetTypeInfoProfileAttributes
            End Get
        End Property

        ''' <summary>
        ''' Created once per object on first use. It is needed only when a time-based link has no
        ''' LAST_SCHED.
        ''' </summary>
        Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then
                    mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
                End If
                Return mTimeZone
            End Get
        End Property

    End Class
End Namespace
