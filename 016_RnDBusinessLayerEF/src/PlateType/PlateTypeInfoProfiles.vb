' Reads and writes the links between a plate type version and its info profiles, stored as
' RndvPltIp rows. The read functions load the plate type through GetPlateType and turn each link
' row into a DTO, filling description, title and image from the linked RndvIp. Update runs the
' sequence calculator, compares the new list with the old one and only then calls Save. Save pairs
' new and old items, routes each new item through AddOrUpdate to AddInfoProfile or
' UpdateInfoProfile, and deletes the rows of old items left unpaired. Every write stamps a WHAT
' code and audit values on the row, and attribute changes go to the lazily created Attributes
' helper, which shares the same session.
Imports RndvPlt = RnD.Model.EF.RndvPlt
Imports PlateTypeInfoProfileSelectDTO = RnD.BusinessLayer.Interfaces.PlateTypeInfoProfileSelectDTO
Imports PlateTypeInfoProfileFullDTO = RnD.BusinessLayer.Interfaces.PlateTypeInfoProfileFullDTO
Imports PlateTypeInfoProfileHeaderDTO = RnD.BusinessLayer.Interfaces.PlateTypeInfoProfileHeaderDTO
Imports InfoProfileFullDTO = RnD.BusinessLayer.Interfaces.InfoProfileFullDTO
Imports AttributeDTO = RnD.BusinessLayer.Interfaces.Model.AttributeDTO
Imports IPlateTypeInfoProfiles = RnD.BusinessLayer.Interfaces.IPlateTypeInfoProfiles
Imports RndvIp = RnD.Model.EF.RndvIp
Imports RndvPltIp = RnD.Model.EF.RndvPltIp
Imports InconsistencyException = RnD.BusinessLayer.EF.Exceptions.InconsistencyException
Imports ItemNotFoundException = RnD.Common.Exceptions.ItemNotFoundException
Imports BusinessException = RnD.Common.Exceptions.BusinessException
Imports InvalidUserInputException = RnD.Common.Exceptions.InvalidUserInputException
Imports DataContext = RnD.Model.EF.RnDConnection
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.Common
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common.Exceptions
Imports RnD.Common.Logging
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Messaging
Imports Ninject.Infrastructure.Language

Namespace PlateType
    Partial Public Class PlateTypeInfoProfiles
        Inherits BusinessObject
        Implements RnD.BusinessLayer.Interfaces.IPlateTypeInfoProfiles

        ''' <summary>
        ''' Backing field for the lazy TimeZone property; stays Nothing until a time-based schedule
        ''' default is first needed.
        ''' </summary>
        Private mTimeZone As Timezone.TimeZone
        Private ReadOnly Property TimeZone As Timezone.TimeZone
            Get
                ' Created once per instance on first use, so every later ClientTimeZoneNow call
                ' works against the same session.
                If (mTimeZone Is Nothing) Then
                    mTimeZone = New Timezone.TimeZone(Me.Session)
                End If
                Return mTimeZone
            End Get
        End Property

        Friend Sub New(ByVal aSession As ISession(Of DataContext))
            MyBase.New(aSession)
        End Sub

        <Interceptor.LogExceptions>
        Friend Function GetFull(ByVal aPlateTypeId As Decimal?, ByVal aRequesTemplatetVersion As Decimal?) As IQueryable(Of InfoProfileFullDTO) Implements IPlateTypeInfoProfiles.GetFull
            ' Each link row becomes the linked info profile's own DTO, with only Sequence taken
            ' from the link.
            Return Me.GetInfoProfiles(aPlateTypeId, aRequesTemplatetVersion)
        End Function

        <Interceptor.LogExceptions>
        Friend Function GetFullRelations(ByVal aPlateTypeId As Decimal?, ByVal aPlateTypeVersion As Decimal?) As IQueryable(Of PlateTypeInfoProfileFullDTO) Implements IPlateTypeInfoProfiles.GetFullRelations
            Dim lPlateType = Me.GetPlateType(aPlateTypeId, aPlateTypeVersion)
            Dim lResult As New List(Of PlateTypeInfoProfileFullDTO)
            For Each lItem As RndvPltIp In lPlateType.RndvPltIp
                Dim lDTO As New PlateTypeInfoProfileFullDTO
                CustomMapper.Map(lItem, lDTO)
                'Handle special case where description is empty and displayTitle is taken from IP on Client side
                Dim lIP = New NavigableRndvPltIp(Session, lItem, True).RndvIp
                If lIP Is Nothing Then
                    'try getting the ip with the same ID (could have been lost during an import)
                    Dim lIPwithSameId As RndvIp = Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = lItem.IP)
                    If lIPwithSameId Is Nothing Then
                        ' A link whose info profile can't be found at all is left out of the
                        ' result rather than raising, unlike GetHeaderRelations.
                        Continue For
                    End If
                    lDTO.ShortDescription = lIPwithSameId.SHORT_DESC
                Else 'If lIP Is Nothing Then
                    lDTO.Description = lIP.DESCRIPTION
                    lDTO.ShortDescription = lIP.SHORT_DESC
                    ' The title set on the link by the mapper wins; otherwise the IP's DSP_TITLE
                    ' is used, and then its DESCRIPTION. For example, a null link title and a null
                    ' DSP_TITLE give the IP description.
                    If lDTO.DisplayTitle Is Nothing Then
                        If lIP.DSP_TITLE Is Nothing Then
                            lDTO.DisplayTitle = lIP.DESCRIPTION
                        Else
                            lDTO.DisplayTitle = lIP.DSP_TITLE
                        End If
                    End If
                    ' A null link image falls back to the IP image, which matches AddInfoProfile
                    ' clearing a link image equal to the IP's.
                    If lDTO.ImageLink Is Nothing Then
                        lDTO.ImageLink = lIP.IMG_LINK
                    End If
                End If 'If lIP Is Nothing Then
                ' Attributes are returned as an empty list here, so callers of this function never
                ' receive link attributes.
                lDTO.Attributes = New List(Of AttributeDTO)
                ' Translations and localizable properties are read after mapping, so they are
                ' based on the DTO's key values.
                lDTO.Translations = Me.MultiLanguage.GetTranslations(lDTO)
                lDTO.LocalizableProperties = Me.MultiLanguage.GetProperties(lDTO)
                ' An IP_Version of -1 marks "use current version"; Save turns the flag back into
                ' -1 when writing.
                lDTO.UseCurrentVersion = lDTO.IP_Version IsNot Nothing AndAlso lDTO.IP_Version.Value = -1
                lResult.Add(lDTO)
            Next
            ' Rows are sorted by Position before returning; the loop itself follows the navigation
            ' collection's order.
            Return lResult.OrderBy(Function(aX) aX.Position).AsQueryable
        End Function

        <Interceptor.LogExceptions>
        Friend Function GetHeaderRelations(ByVal aPlateTypeId As Decimal?, ByVal aPlateTypeVersion As Decimal?) As IQueryable(Of PlateTypeInfoProfileHeaderDTO) Implements IPlateTypeInfoProfiles.GetHeaderRelations
            Dim lPlateType = Me.GetPlateType(aPlateTypeId, aPlateTypeVersion)
            Dim lResult As New List(Of PlateTypeInfoProfileHeaderDTO)
            For Each lItem As RndvPltIp In lPlateType.RndvPltIp
                Dim lDTO As New PlateTypeInfoProfileHeaderDTO
                CustomMapper.Map(lItem, lDTO)
                Dim lNavigable = New NavigableRndvPltIp(Session, lItem, True)
                Dim lIP = lNavigable.RndvIp
                If lIP Is Nothing Then
                    ' Header rows need a description, so a missing info profile aborts the whole
                    ' call with an inconsistency error.
                    Throw New InconsistencyException(GetTranslatedException("InfoProfileNotFound"))
                End If
                lDTO.Description = lIP.DESCRIPTION
                lResult.Add(lDTO)
            Next
            Return lResult.AsQueryable
        End Function

        <Interceptor.LogExceptions>
        Friend Sub Update(ByVal aNewInfoProfiles As List(Of PlateTypeInfoProfileFullDTO), ByVal aOldInfoProfiles As List(Of PlateTypeInfoProfileFullDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            ' These three calls run before the comparison, so anything they change on the new
            ' items is part of the diff and of the IP and Sequence keys that Save later matches
            ' on.
            SequenceCalculator.AssignSequenceToNewItems(aNewInfoProfiles.ToEnumerable)
            SequenceCalculator.AssignPositionToNewItems(aNewInfoProfiles.ToEnumerable)
            SequenceCalculator.VerifyAndUpdatePositions(aNewInfoProfiles.ToEnumerable, True)
            Dim lCompObj = CompareObjectsUtils.GetObjectComparer(CType(Nothing, Integer?)).Compare(aNewInfoProfiles, aOldInfoProfiles)
            ' When the lists are equal nothing is written; translations and attributes are then
            ' left untouched as well.
            If lCompObj.Differences.Any Then
                Me.Save(aNewInfoProfiles, aOldInfoProfiles, aParentId, aParentVersion)
            End If
        End Sub

        ''' <summary>
        ''' Adds one link row per DTO with no matching against existing rows; attributes and
        ''' translations aren't handled here.
        ''' </summary>
        Friend Sub InsertInfoProfiles(ByVal aInfoProfiles As List(Of PlateTypeInfoProfileFullDTO), ByVal aParentVersion As Decimal?)
            For Each lNewInfoProfile As PlateTypeInfoProfileFullDTO In aInfoProfiles
                Dim lNewRecord As New RndvPltIp
                CustomMapper.Map(lNewInfoProfile, lNewRecord)
                ' aParentVersion must have a value; it overrides whatever version the mapper
                ' copied from the DTO.
                lNewRecord.VERSION = aParentVersion.Value
                lNewRecord.WHAT = What.RndvPltIp_CR.ToString
                Dim ldicNewValues As New Dictionary(Of String, Object)
                ldicNewValues.Add("IP_SHORT_DESC", lNewInfoProfile.ShortDescription)
                ' The audit entry records the short description from the DTO under the
                ' IP_SHORT_DESC key.
                lNewRecord.SetAuditWhatDescription(lNewRecord.WHAT, Me.Session, Nothing, ldicNewValues)
                Session.Context.RndvPltIp.AddFast(Session.Context, lNewRecord)
            Next
        End Sub

        <Interceptor.LogExceptions>
        Private Sub Save(ByVal aNewInfoProfiles As IEnumerable(Of PlateTypeInfoProfileFullDTO), ByVal aOldInfoProfiles As ICollection(Of PlateTypeInfoProfileFullDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            For Each lNewInfoProfile In aNewInfoProfiles
                'if the use_current_version is true, force the current version (-1)
                If lNewInfoProfile.UseCurrentVersion AndAlso (lNewInfoProfile.IP_Version Is Nothing OrElse lNewInfoProfile.IP_Version <> -1) Then lNewInfoProfile.IP_Version = -1
                ' An old item pairs with a new one only when PT, Version, IP and Sequence are all
                ' equal; a changed sequence therefore counts as an unpaired new item plus an
                ' unpaired old item.
                Dim lOldInfoProfile = aOldInfoProfiles.FirstOrDefault(Function(aX) aX.PT.Equals(lNewInfoProfile.PT) AndAlso aX.Version.Equals(lNewInfoProfile.Version) AndAlso aX.IP.Equals(lNewInfoProfile.IP) AndAlso aX.Sequence.Equals(lNewInfoProfile.Sequence))
                ' The database row is looked up under the caller's parent id and version, not the
                ' DTO's own PT and Version.
                Dim lItemFromDb = Session.Context.RndvPltIp.FindFast(Session.Context, aParentId, aParentVersion, lNewInfoProfile.IP, lNewInfoProfile.Sequence)
                If lOldInfoProfile IsNot Nothing Then
                    ' Paired old items are removed from the caller's collection, so once the loop
                    ' ends it holds only items to delete.
                    aOldInfoProfiles.Remove(lOldInfoProfile)
                End If
                Me.AddOrUpdate(lNewInfoProfile, lOldInfoProfile, lItemFromDb, aParentId, aParentVersion)
            Next
            ' The projection is lazy: FindFast runs per old item as the loop reaches it, after all
            ' adds and updates above.
            For Each lOldAndItemFromDb In aOldInfoProfiles.Select(Function(lOldInfoProfile) New With {.lItemFromDatabase = Session.Context.RndvPltIp.FindFast(Session.Context, aParentId, aParentVersion, lOldInfoProfile.IP, lOldInfoProfile.Sequence), .lAttributes = lOldInfoProfile.Attributes})
                'we found an item in the DB, delete it
                If lOldAndItemFromDb.lItemFromDatabase IsNot Nothing Then
                    lOldAndItemFromDb.lItemFromDatabase.WHAT = What.RndvPltIp_DE.ToString
                    Dim lDickValues As New Dictionary(Of String, Object)
                    Dim lIP = New NavigableRndvPltIp(Session, lOldAndItemFromDb.lItemFromDatabase, True).RndvIp
                    Dim lShortDesc As String = ""
                    If lIP Is Nothing Then
                        Dim lValidIPs = Me.Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = lOldAndItemFromDb.lItemFromDatabase.IP)
                        If lValidIPs Is Nothing Then
                            ' When neither the navigable lookup nor the id lookup finds an info
                            ' profile, the row is skipped and stays in the context, not removed.
                            Continue For
                        Else
                            lShortDesc = lValidIPs.SHORT_DESC
                        End If
                    Else
                        lShortDesc = lIP.SHORT_DESC
                    End If
                    lDickValues.Add("IP_SHORT_DESC", lShortDesc)
                    lOldAndItemFromDb.lItemFromDatabase.SetAuditWhatDescription(lOldAndItemFromDb.lItemFromDatabase.WHAT, Me.Session, Nothing, lDickValues)
                    ' The WHAT code and audit description are set before removal so the delete is
                    ' recorded with the IP short description.
                    Session.Context.RndvPltIp.Remove(lOldAndItemFromDb.lItemFromDatabase)
                    If lOldAndItemFromDb.lAttributes IsNot Nothing AndAlso lOldAndItemFromDb.lAttributes.Any Then
                        ' Passing an empty new list with the old attributes removes every
                        ' attribute of the deleted link.
                        Me.Attributes.Update(New List(Of AttributeDTO), lOldAndItemFromDb.lAttributes.ToList, lOldAndItemFromDb.lItemFromDatabase)
                    End If
                End If
            Next
        End Sub

        <Interceptor.LogExceptions>
        Private Sub AddOrUpdate(ByVal aNewInfoProfile As PlateTypeInfoProfileFullDTO, ByVal aOldInfoProfile As PlateTypeInfoProfileFullDTO, ByVal aItemFromDb As RndvPltIp, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            'if item in database is nothing, it means that we need to add a new item and attach it
            If aItemFromDb Is Nothing Then
                ' No row under this key means a new link, including a link whose sequence changed
                ' and so no longer matches its old row.
                Me.AddInfoProfile(aNewInfoProfile, aParentId, aParentVersion)
            Else
                'item exist in database, update it
                UpdateInfoProfile(aNewInfoProfile, aOldInfoProfile, aItemFromDb)
            End If 'If aItemFromDb Is Nothing Then

            'update translations
            Me.MultiLanguage.UpdateTranslations(aNewInfoProfile)
        End Sub

        ''' <summary>
        ''' aParentId, aParentVersion and aNewInfoProfile.IP must have values; the .Value reads
        ''' below throw otherwise.
        ''' </summary>
        Private Sub AddInfoProfile(ByVal aNewInfoProfile As PlateTypeInfoProfileFullDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            Dim lPlateType = Session.Context.RndvPlt.FindFast(Session.Context, aParentId, aParentVersion)
            Dim lNewIp As New RndvPltIp With {
                .PT = aParentId.Value,
                .VERSION = aParentVersion.Value,
                .IP = aNewInfoProfile.IP.Value,
                .FREQ_TP = aNewInfoProfile.FrequencyType,
                .FREQ_UNIT = If(aNewInfoProfile.FrequencyUnit IsNot Nothing, aNewInfoProfile.FrequencyUnit, String.Empty), 'Use empty string to replace the null value
                .FREQ_VAL = aNewInfoProfile.FrequencyValue,
                .INVERT_FREQ = NullableBool.[False],
                .LAST_CNT = aNewInfoProfile.LastCount,
                .LAST_SCHED = aNewInfoProfile.LastScheduled,
                .LAST_VAL = aNewInfoProfile.LastValue,
                .IP_VERSION = aNewInfoProfile.IP_Version,
                .SEQ = aNewInfoProfile.Sequence,
                .HIDDEN = aNewInfoProfile.IsHidden,
                .INHERIT_AU = If(aNewInfoProfile.InheritAttributes = Nothing, ThreeState.Undefined, aNewInfoProfile.InheritAttributes),
                .IS_PROTECTED = If(aNewInfoProfile.IsProtected = Nothing, ThreeState.Undefined, aNewInfoProfile.IsProtected),
                .IMG_LINK = aNewInfoProfile.ImageLink,
                .POSITION = aNewInfoProfile.Position
            }
            ' A time-based profile with no last scheduled time starts from the current client
            ' time-zone time.
            If (lNewIp.FREQ_TP = FrequencyType.TimeBased) Then
                lNewIp.LAST_SCHED = If(lNewIp.LAST_SCHED Is Nothing, TimeZone.ClientTimeZoneNow(), lNewIp.LAST_SCHED)
            End If
            'If IP and PLT_IP ImageLink are equal, then remove Image Link at PLT_IP level.
            Dim lNavigable = New NavigableRndvPltIp(Session, lNewIp, True)
            Dim lIP = lNavigable.RndvIp
            If lIP IsNot Nothing Then
                ' Storing the same image link twice would be redundant, because GetFullRelations
                ' falls back to the IP image when the link image is null.
                If (Not lNewIp.IMG_LINK Is Nothing AndAlso lNewIp.IMG_LINK.Equals(lIP.IMG_LINK)) Then
                    lNewIp.IMG_LINK = Nothing
                End If
            End If
            lNewIp.WHAT = What.RndvPltIp_CR.ToString
            Dim ldicNewValues As New Dictionary(Of String, Object)
            ldicNewValues.Add("IP_SHORT_DESC", aNewInfoProfile.ShortDescription)
            lNewIp.SetAuditWhatDescription(lNewIp.WHAT, Session, Nothing, ldicNewValues)

            ' Count-based profiles always get the unit "rq", overriding the empty-string default
            ' set above; this runs after the audit description is built.
            lNewIp.FREQ_UNIT = If(lNewIp.FREQ_TP = FrequencyType.CountBased, "rq", lNewIp.FREQ_UNIT)
            Session.Context.RndvPltIp.AddFast(Session.Context, lNewIp)
            If aNewInfoProfile.Attributes IsNot Nothing AndAlso aNewInfoProfile.Attributes.Any Then
                Dim lAttributes = aNewInfoProfile.Attributes.ToList
                ' Attributes are stamped with the link's parent id and version before being saved
                ' against it.
                For Each lAttribute In lAttributes
                    lAttribute.ParentId = aParentId
                    lAttribute.ParentVersion = aParentVersion
                Next
                ' The row just added is fetched again through FindFast so the attribute helper
                ' receives the tracked entity; an empty old list makes every attribute an insert.
                Dim lItemFromDb = Session.Context.RndvPltIp.FindFast(Session.Context, aParentId, aParentVersion, aNewInfoProfile.IP, aNewInfoProfile.Sequence)
                Me.Attributes.Update(lAttributes, New List(Of AttributeDTO), lItemFromDb)
            End If
        End Sub

        ''' <summary>
        ''' Updates one paired link. When the sequence changes, the row is replaced, because the
        ''' sequence is part of the key FindFast uses.
        ''' </summary>
        Private Sub UpdateInfoProfile(ByVal aNewInfoProfile As PlateTypeInfoProfileFullDTO, ByVal aOldInfoProfile As PlateTypeInfoProfileFullDTO, ByVal aItemFromDb As RndvPltIp)
            Dim lObjCompare = CompareObjectsUtils.GetObjectComparer(GetType(PlateTypeInfoProfileFullDTO))
            Dim lOldInfoProfileDTO As New PlateTypeInfoProfileFullDTO
            ' Without a caller-supplied old item, the baseline is rebuilt from the database row,
            ' so the diff runs against stored values.
            If aOldInfoProfile Is Nothing Then
                CustomMapper.Map(aItemFromDb, lOldInfoProfileDTO)
            Else
                lOldInfoProfileDTO = aOldInfoProfile
            End If
            Dim ldicNewValues As New Dictionary(Of String, Object)

            'Perform check of differences on all properties at DTO record level
            Dim lCompObj = lObjCompare.Compare(aNewInfoProfile, lOldInfoProfileDTO)
            If lCompObj.Differences.Any Then
                Dim lNewInfoProfile As New PlateTypeInfoProfileFullDTO
                ' The update starts from the stored values and only the properties that differ are
                ' copied over, leaving unchanged stored fields as they are.
                CustomMapper.Map(aItemFromDb, lNewInfoProfile)
                lCompObj.SetObjectDifferenceOnly(lNewInfoProfile)
                lNewInfoProfile.InheritAttributes = If(aNewInfoProfile.InheritAttributes = Nothing, ThreeState.Undefined, aNewInfoProfile.InheritAttributes)
                lNewInfoProfile.IsProtected = If(aNewInfoProfile.IsProtected = Nothing, ThreeState.Undefined, aNewInfoProfile.IsProtected)
                ' Sequence must have a value here. For example, stored SEQ 2 and a new Sequence of
                ' 3 take the replace path; equal values update the row in place.
                If lNewInfoProfile.Sequence.Value <> aItemFromDb.SEQ Then
                    ' The replacement starts as a copy of the stored row; the mapper then overlays
                    ' the merged DTO on top of it.
                    Dim lNewInfoProfileToAdd As New RndvPltIp With {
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
                        .PT = aItemFromDb.PT,
                        .VERSION = aItemFromDb.VERSION,
                        .POSITION = aItemFromDb.POSITION
                    }
                    aItemFromDb.WHAT = What.RndvPltIp_UPD.ToString
                    ' The old row is removed before the replacement is added, and it keeps its UPD
                    ' code rather than DE.
                    Session.Context.RndvPltIp.RemoveFast(Session.Context, aItemFromDb)
                    CustomMapper.Map(lNewInfoProfile, lNewInfoProfileToAdd)
                    If (lNewInfoProfileToAdd.FREQ_TP = FrequencyType.TimeBased) Then
                        lNewInfoProfileToAdd.LAST_SCHED = If(lNewInfoProfileToAdd.LAST_SCHED Is Nothing, TimeZone.ClientTimeZoneNow(), lNewInfoProfileToAdd.LAST_SCHED)
                    End If
                    lNewInfoProfileToAdd.FREQ_UNIT = If(lNewInfoProfileToAdd.FREQ_TP = FrequencyType.CountBased, "rq", lNewInfoProfileToAdd.FREQ_UNIT)
                    lNewInfoProfileToAdd.WHAT = What.RndvPltIp_UPD.ToString
                    'Search Ip Description
                    ldicNewValues.Clear()
                    ldicNewValues.Add("IP_SHORT_DESC", aNewInfoProfile.ShortDescription)
                    lNewInfoProfileToAdd.SetAuditWhatDescription(lNewInfoProfileToAdd.WHAT, Session, Nothing, ldicNewValues)
                    Session.Context.RndvPltIp.AddFast(Session.Context, lNewInfoProfileToAdd)
                Else
                    CustomMapper.Map(lNewInfoProfile, aItemFromDb)
                    ' Same "rq" rule as in AddInfoProfile; it is applied on both paths.
                    aItemFromDb.FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "rq", aItemFromDb.FREQ_UNIT)
                End If 'If lNewInfoProfile.Sequence.Value <> aItemFromDb.SEQ Then
            End If 'If lCompObj.Differences.Any Then

            ' The row is looked up with the new DTO's own key, so after a sequence change
            ' attributes attach to the replacement row, not the removed one.
            Dim lItemFromDB As RndvPltIp = Session.Context.RndvPltIp.FindFast(Session.Context, aNewInfoProfile.PT, aNewInfoProfile.Version, aNewInfoProfile.IP, aNewInfoProfile.Sequence)
            ' Null attribute lists become empty lists, so a side that has no attributes is treated
            ' as having none to add or delete.
            Me.Attributes.Update(If(aNewInfoProfile.Attributes IsNot Nothing, aNewInfoProfile.Attributes.ToList, New List(Of AttributeDTO)), If(lOldInfoProfileDTO.Attributes IsNot Nothing, lOldInfoProfileDTO.Attributes.ToList, New List(Of AttributeDTO)), lItemFromDB)
            ' This runs on every call, even with no differences, and uses the old short
            ' description; on the replace path it targets the removed row.
            aItemFromDb.WHAT = What.RndvPltIp_UPD.ToString
            'Search Ip Description
            ldicNewValues.Clear()
            ldicNewValues.Add("IP_SHORT_DESC", lOldInfoProfileDTO.ShortDescription)
            aItemFromDb.SetAuditWhatDescription(aItemFromDb.WHAT, Session, Nothing, ldicNewValues)
        End Sub

        <Interceptor.LogExceptions>
        Private Function GetSequenceNumber(ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?) As Decimal
            ' Rows still pending in the context and rows in the database are collected together,
            ' so unsaved adds also count toward the highest sequence.
            Dim lQAs = (From lX In Session.Context.RndvPltIp.Local
            Where lX.PT = aParentId.Value AndAlso lX.VERSION = aParentVersion.Value).ToList
            lQAs.AddRange(Session.Context.RndvPltIp.Where(Function(aX) aX.PT = aParentId.Value AndAlso aX.VERSION = aParentVersion.Value).ToList)
            If lQAs.Any = False Then
                Return 1
            End If
            ' The next sequence is one past the highest found. For example, SEQ values 1, 3 and 3
            ' give 4, and no rows at all give 1.
            Return lQAs.Select(Function(aX) aX.SEQ).Max + 1
        End Function

        Private Function GetInfoProfiles(ByVal aPlateTypeId As Decimal?, ByVal aRequesTemplatetVersion As Decimal?) As IQueryable(Of InfoProfileFullDTO)
            Dim lPlateType = Me.GetPlateType(aPlateTypeId, aRequesTemplatetVersion)
            Dim lResults As New List(Of InfoProfileFullDTO)
            For Each lPltIp In lPlateType.RndvPltIp
                Dim lIP = New NavigableRndvPltIp(Session, lPltIp, True).RndvIp
                If lIP Is Nothing Then
                    ' Unlike GetFullRelations, a missing info profile is an error here rather than
                    ' a skipped row.
                    Throw New InconsistencyException(GetTranslatedException("InfoProfileNotFound"))
                End If
                Dim lInfoProfileDTO As New InfoProfileFullDTO
                CustomMapper.Map(lIP, lInfoProfileDTO)
                lInfoProfileDTO.Sequence = lPltIp.SEQ
                lResults.Add(lInfoProfileDTO)
            Next
            Return lResults.AsQueryable
        End Function

        ''' <summary>
        ''' Backing field for the lazy Attributes helper, created on first attribute update with
        ''' this object's session.
        ''' </summary>
        Private mPlateTypeInfoProfileAttributes As PlateTypeInfoProfileAttributes
        Private ReadOnly Property Attributes As PlateTypeInfoProfileAttributes
            Get
                If mPlateTypeInfoProfileAttributes Is Nothing Then
                    mPlateTypeInfoProfileAttributes = New PlateTypeInfoProfileAttributes(Me.Session)
                End If
                Return mPlateTypeInfoProfileAttributes
            End Get
        End Property

        <Interceptor.LogExceptions>
        Private Function GetPlateType(ByVal aPlateTypeId As Decimal?, ByVal aRequestTypeVersion As Decimal?) As RndvPlt
            Dim lPlateType As RndvPlt = Session.Context.RndvPlt.FindFast(Session.Context, aPlateTypeId, aRequestTypeVersion)
            ' Every read path starts here, so a missing plate type version surfaces as a business
            ' error before any link is read.
            If lPlateType Is Nothing Then
                Throw New BusinessException(GetTranslatedException("PlateTypeNotFound"))
            End If
            Return lPlateType
        End Function

    End Class

End Namespace
