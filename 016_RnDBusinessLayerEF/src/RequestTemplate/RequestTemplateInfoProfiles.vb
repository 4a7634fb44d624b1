' Reads and writes the links between one request template version and its info profiles, stored as
' RndvRtIp rows under the template's RndvRt record. The read methods load the template through
' GetRequestTemplate, walk its RndvRtIp collection and fill DTOs from each row plus the RndvIp
' that NavigableRndvRtIp resolves for it. Update numbers the new list, compares it with the old
' one and, only when they differ, runs Save. Save pairs new items with old ones, inserts or
' updates each through AddOrUpdate, then deletes the rows left only on the old side. Adds and
' deletes set WHAT and write an audit description carrying the info profile's short description,
' and attribute changes go to a RequestTemplateInfoProfileAttributes instance created on first
' use.
Imports System.Collections.Generic
Imports KellermanSoftware.CompareNetObjects
Imports Ninject.Infrastructure.Language
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF.ExtensionMethods
Namespace RequestTemplate
Public Class RequestTemplateInfoProfiles
  Inherits BusinessObject
  Implements IRequestTemplateInfoProfiles

#Region "Variables"

  ''' <summary>
  ''' Created on first use by the TimeZone property; supplies the client-zone current time for
  ''' time-based rows that have no last-scheduled value.
  ''' </summary>
  Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone

  ''' <summary>
  ''' Created on first use by the Attributes property and shared by every attribute update made
  ''' through this instance.
  ''' </summary>
  Private mRequestTemplateInfoProfileAttributes As RequestTemplateInfoProfileAttributes

#End Region

#Region "Constructors"

  Friend Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
    MyBase.New(aSession)
  End Sub

#End Region

#Region "Internal methods"

  ''' <summary>
  ''' Returns the info profiles themselves, mapped from RndvIp, rather than the link rows; throws
  ''' InconsistencyException as soon as one linked info profile cannot be resolved.
  ''' </summary>
  Friend Function GetFull(ByVal aRequestTemplateId As Decimal?, ByVal aRequesTemplatetVersion As Decimal?) As IQueryable(Of InfoProfileFullDTO) Implements IRequestTemplateInfoProfiles.GetFull
    Return GetInfoProfiles(aRequestTemplateId, aRequesTemplatetVersion)
  End Function

  ''' <summary>
  ''' Builds one full DTO per link row, filled first from the row and then from its info profile; a
  ''' row whose info profile is found neither by navigation nor by IP is skipped, and the result is
  ''' ordered by Position.
  ''' </summary>
  Friend Function GetFullRelations(ByVal aRequestTemplateId As Decimal?, ByVal aRequestTemplateVersion As Decimal?) As IQueryable(Of RequestTemplateInfoProfileFullDTO) Implements IRequestTemplateInfoProfiles.GetFullRelations

    Dim fRequestTemplate As RequestTemplateRecord = GetRequestTemplate(aRequestTemplateId, aRequestTemplateVersion)
    Dim infoProfiles As New List(Of RequestTemplateInfoProfileFullDTO)

    For Each context As RnD.Model.EF.RndvRtIp In fRequestTemplate.RndvRtIp

      Dim infoProfile As New RequestTemplateInfoProfileFullDTO

      CustomMapper.Map(context, infoProfile)
      Dim fsourceInfoProfile As RnD.Model.EF.RndvIp = New RnD.BusinessLayer.EF.Navigable.NavigableRndvRtIp(Session, context, True).RndvIp

      If fsourceInfoProfile Is Nothing Then
        ' Fallback matches on IP alone, ignoring the linked version, and takes only the short
        ' description, so Description, DisplayTitle and ImageLink keep whatever the row mapping
        ' gave.
        Dim fsourceInfoProfiles As RnD.Model.EF.RndvIp = Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = context.IP)
        If fsourceInfoProfiles Is Nothing Then
          Continue For
        Else
          infoProfile.ShortDescription = fsourceInfoProfiles.SHORT_DESC
        End If
      Else
        infoProfile.Description = fsourceInfoProfile.DESCRIPTION
        infoProfile.ShortDescription = fsourceInfoProfile.SHORT_DESC
        ' Title and image set on the link row take precedence; only when they are Nothing are they
        ' filled from the info profile, the title falling back to DESCRIPTION when DSP_TITLE is
        ' Nothing.
        If infoProfile.DisplayTitle Is Nothing Then
          If fsourceInfoProfile.DSP_TITLE Is Nothing Then
            infoProfile.DisplayTitle = fsourceInfoProfile.DESCRIPTION
          Else
            infoProfile.DisplayTitle = fsourceInfoProfile.DSP_TITLE
          End If
        End If
        If infoProfile.ImageLink Is Nothing Then
          infoProfile.ImageLink = fsourceInfoProfile.IMG_LINK
        End If
      End If
      ' Attributes are not loaded here; the list starts empty.
      infoProfile.Attributes = New List(Of AttributeDTO)
      infoProfile.Translations = MultiLanguage.GetTranslations(infoProfile)
      infoProfile.LocalizableProperties = MultiLanguage.GetProperties(infoProfile)
      ' An IP_Version of -1 marks a link that follows the current version of the info profile;
      ' Save turns the flag back into -1 when writing.
      infoProfile.UseCurrentVersion = (infoProfile.IP_Version = -1)
      infoProfiles.Add(infoProfile)
    Next context

    Return infoProfiles.OrderBy(Function(aX) aX.Position).AsQueryable
  End Function

  ''' <summary>
  ''' Fills only the row-mapped fields plus Description; unlike GetFullRelations a missing info
  ''' profile throws instead of being skipped, and the rows are not sorted.
  ''' </summary>
  Friend Function GetHeaderRelations(ByVal aRequestTemplateId As Decimal?, ByVal aRequestTemplateVersion As Decimal?) As IQueryable(Of RequestTemplateInfoProfileHeaderDTO) Implements IRequestTemplateInfoProfiles.GetHeaderRelations

    Dim fRequestTemplate As RequestTemplateRecord = GetRequestTemplate(aRequestTemplateId, aRequestTemplateVersion)
    Dim infoProfiles As New List(Of RequestTemplateInfoProfileHeaderDTO)

    For Each context As RnD.Model.EF.RndvRtIp In fRequestTemplate.RndvRtIp

      Dim infoProfile As New RequestTemplateInfoProfileHeaderDTO

      CustomMapper.Map(context, infoProfile)

      Dim fsourceInfoProfile As RnD.Model.EF.RndvIp = New RnD.BusinessLayer.EF.Navigable.NavigableRndvRtIp(Session, context, True).RndvIp

      If fsourceInfoProfile Is Nothing Then
        Throw New InconsistencyException(GetTranslatedException("InfoProfileNotFound"))
      End If

      infoProfile.Description = fsourceInfoProfile.DESCRIPTION

      infoProfiles.Add(infoProfile)

    Next context

    Return infoProfiles.AsQueryable

  End Function

  Friend Sub Update(ByVal aNewInfoProfiles As List(Of RequestTemplateInfoProfileFullDTO),
                    ByVal aOldInfoProfiles As List(Of RequestTemplateInfoProfileFullDTO),
                    ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

    ' Sequences and positions are assigned before the comparison, so the list that is compared and
    ' saved already carries its numbers.
    SequenceCalculator.AssignSequenceToNewItems(aNewInfoProfiles.ToEnumerable())
    SequenceCalculator.AssignPositionToNewItems(aNewInfoProfiles.ToEnumerable())
    SequenceCalculator.VerifyAndUpdatePositions(aNewInfoProfiles.ToEnumerable(), True)

    ' No difference means nothing is written. Save removes matched items from aOldInfoProfiles, so
    ' the caller's old list is changed by this call.
    If CompareObjectsUtils.GetObjectComparer().Compare(aNewInfoProfiles, aOldInfoProfiles).Differences.Any Then
      Save(aNewInfoProfiles, aOldInfoProfiles, aParentId, aParentVersion)
    End If

  End Sub

  ''' <summary>
  ''' Adds one row per DTO with WHAT set to A and VERSION forced to aParentVersion, which must have
  ''' a value; no sequences are assigned, no audit description is written and no attributes are
  ''' saved.
  ''' </summary>
  Friend Sub InsertInfoProfiles(ByVal aInfoProfiles As List(Of RequestTemplateInfoProfileFullDTO), ByVal aParentVersion As Decimal?)

    For Each fInfoProfile In aInfoProfiles
      Dim fItemFromDb As New RnD.Model.EF.RndvRtIp
      CustomMapper.Map(fInfoProfile, fItemFromDb)
      fItemFromDb.VERSION = aParentVersion.Value
      fItemFromDb.WHAT = What.A.ToString
      Session.Context.RndvRtIp.AddFast(Session.Context, fItemFromDb)
    Next

  End Sub

#End Region

#Region "Private methods"

  Private Sub Save(ByVal aNewInfoProfiles As IEnumerable(Of RequestTemplateInfoProfileFullDTO), ByVal aOldInfoProfiles As ICollection(Of RequestTemplateInfoProfileFullDTO),
                   ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

    For Each fNewInfoProfile In aNewInfoProfiles

      ' UseCurrentVersion wins over a specific version: with UseCurrentVersion True and IP_Version
      ' 3, IP_Version becomes -1 before the item is compared and saved.
      If fNewInfoProfile.UseCurrentVersion AndAlso (fNewInfoProfile.IP_Version Is Nothing OrElse fNewInfoProfile.IP_Version <> -1) Then
        fNewInfoProfile.IP_Version = -1
      End If
      ' An old item matches only when RT, Version, IP and Sequence are all equal; each match is
      ' removed from the old collection, so whatever remains after this loop is treated as
      ' deleted.
      Dim fOldInfoProfile As RequestTemplateInfoProfileFullDTO = aOldInfoProfiles.FirstOrDefault(Function(aX) aX.RT.Equals(fNewInfoProfile.RT) AndAlso aX.Version.Equals(fNewInfoProfile.Version) AndAlso
                                                                                         aX.IP.Equals(fNewInfoProfile.IP) AndAlso aX.Sequence.Equals(fNewInfoProfile.Sequence))

      ' The row is looked up by the parent key and the new item's IP and Sequence, whether or not
      ' an old item matched; a missing row means insert.
      Dim fItemFromDb As RnD.Model.EF.RndvRtIp = Session.Context.RndvRtIp.FindFast(Session.Context, aParentId, aParentVersion, fNewInfoProfile.IP, fNewInfoProfile.Sequence)

      If fOldInfoProfile IsNot Nothing Then
        aOldInfoProfiles.Remove(fOldInfoProfile)
      End If
      AddOrUpdate(fNewInfoProfile, fOldInfoProfile, fItemFromDb, aParentId, aParentVersion)
    Next

    ' Each leftover old item is located by its IP and Sequence; one whose row is not found is
    ' skipped without error.
    For Each fOldProfiles In aOldInfoProfiles.Select(Function(lOldInfoProfile) New With {.lItemFromDatabase = Session.Context.RndvRtIp.FindFast(Session.Context, aParentId, aParentVersion, lOldInfoProfile.IP, lOldInfoProfile.Sequence), .lAttributes = lOldInfoProfile.Attributes})
      If fOldProfiles.lItemFromDatabase IsNot Nothing Then

        ' WHAT is set to D and the audit description written before Remove, so the audit records a
        ' delete together with the info profile's short description.
        fOldProfiles.lItemFromDatabase.WHAT = What.D.ToString
        AddDescriptionToAudit(fOldProfiles.lItemFromDatabase)
        Me.Session.Context.RndvRtIp.Remove(fOldProfiles.lItemFromDatabase)

        ' The deleted link's attributes are passed as the old side against an empty new list, so
        ' all of them are handled as removed.
        If fOldProfiles.lAttributes IsNot Nothing AndAlso fOldProfiles.lAttributes.Any Then
          Attributes.Update(New List(Of AttributeDTO), fOldProfiles.lAttributes.ToList, fOldProfiles.lItemFromDatabase)
        End If
      End If
    Next

  End Sub

  ''' <summary>
  ''' Insert or update is decided by whether the database row exists, not by whether an old DTO
  ''' matched; translations are updated in both cases.
  ''' </summary>
  Private Sub AddOrUpdate(ByVal aNewInfoProfile As RequestTemplateInfoProfileFullDTO, ByVal aOldInfoProfile As RequestTemplateInfoProfileFullDTO,
                          ByVal aItemFromDb As RnD.Model.EF.RndvRtIp, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

    If aItemFromDb Is Nothing Then
      AddInfoProfile(aNewInfoProfile, aParentId, aParentVersion)
    Else
      UpdateInfoProfile(aNewInfoProfile, aOldInfoProfile, aItemFromDb)
    End If
    MultiLanguage.UpdateTranslations(aNewInfoProfile)

  End Sub

  Private Sub AddInfoProfile(ByVal aNewInfoProfile As RequestTemplateInfoProfileFullDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

    ' The parent template must exist, because its frequency settings are read below without a null
    ' check; aParentId, aParentVersion, IP and Sequence must all have values.
    Dim fRT = Session.Context.RndvRt.FindFast(Session.Context, aParentId, aParentVersion)

    ' Defaults: an Undefined frequency type or a Nothing unit comes from the template; INVERT_FREQ
    ' always comes from the template, with Undefined stored as False; NotSet three-state values
    ' are stored as NotSpecified.
    Dim fItemFromDb As New RnD.Model.EF.RndvRtIp With {.RT = aParentId.Value,
          .VERSION = aParentVersion.Value,
          .IP = aNewInfoProfile.IP.Value,
          .FREQ_TP = If(aNewInfoProfile.FrequencyType = FrequencyType.Undefined, fRT.FREQ_TP, aNewInfoProfile.FrequencyType),
          .FREQ_UNIT = If(aNewInfoProfile.FrequencyUnit IsNot Nothing, aNewInfoProfile.FrequencyUnit, fRT.FREQ_UNIT),
          .FREQ_VAL = aNewInfoProfile.FrequencyValue,
          .INVERT_FREQ = If(fRT.INVERT_FREQ = NullableBool.Undefined, NullableBool.False, fRT.INVERT_FREQ),
          .LAST_CNT = aNewInfoProfile.LastCount,
          .LAST_SCHED = aNewInfoProfile.LastScheduled,
          .LAST_VAL = aNewInfoProfile.LastValue,
          .IP_VERSION = aNewInfoProfile.IP_Version,
          .IMG_LINK = aNewInfoProfile.ImageLink,
          .SEQ = aNewInfoProfile.Sequence.Value,
          .HIDDEN = aNewInfoProfile.IsHidden,
          .INHERIT_AU = If(aNewInfoProfile.InheritAttributes = ThreeState.NotSet, ThreeState.NotSpecified, aNewInfoProfile.InheritAttributes),
          .IS_PROTECTED = If(aNewInfoProfile.IsProtected = ThreeState.NotSet, ThreeState.NotSpecified, aNewInfoProfile.IsProtected),
          .POSITION = aNewInfoProfile.Position}
    ' A time-based row without LAST_SCHED starts at the client time zone's current time.
    If fItemFromDb.FREQ_TP = FrequencyType.TimeBased Then
      fItemFromDb.LAST_SCHED = If(fItemFromDb.LAST_SCHED, TimeZone.ClientTimeZoneNow)
    End If

    Dim fIP = New RnD.BusinessLayer.EF.Navigable.NavigableRndvRtIp(Session, fItemFromDb, True).RndvIp
    If fIP IsNot Nothing Then
      ' An image link equal to the info profile's own IMG_LINK is stored as Nothing, so the row
      ' keeps only an override; GetFullRelations fills it back from the info profile on read.
      If fItemFromDb.IMG_LINK IsNot Nothing AndAlso fItemFromDb.IMG_LINK.Equals(fIP.IMG_LINK) Then
        fItemFromDb.IMG_LINK = Nothing
      End If
    End If

    fItemFromDb.WHAT = What.A.ToString
    ' Count-based rows always get the unit "rq", overriding whatever came from the DTO or the
    ' template.
    fItemFromDb.FREQ_UNIT = If(fItemFromDb.FREQ_TP = FrequencyType.CountBased, "rq", fItemFromDb.FREQ_UNIT)
    AddDescriptionToAudit(fItemFromDb)
    Session.Context.RndvRtIp.AddFast(Session.Context, fItemFromDb)

    ' Parent id and version are stamped onto every attribute, the new row is fetched back by its
    ' key, and all attributes are passed as new against an empty old list.
    If aNewInfoProfile.Attributes IsNot Nothing AndAlso aNewInfoProfile.Attributes.Any Then
      Dim fNewAttributes = aNewInfoProfile.Attributes.ToList
      For Each fNewAttribute In fNewAttributes
        fNewAttribute.ParentId = aParentId
        fNewAttribute.ParentVersion = aParentVersion
      Next
      Dim fRndvRtIp = Session.Context.RndvRtIp.FindFast(Session.Context, aParentId, aParentVersion, aNewInfoProfile.IP, aNewInfoProfile.Sequence)
      Attributes.Update(fNewAttributes, New List(Of AttributeDTO), fRndvRtIp)
    End If

  End Sub

  ''' <summary>
  ''' Compares the new DTO with the old one, or with a DTO mapped from the database row when no old
  ''' item matched; when they differ, the database row's values are combined with the comparison
  ''' result.
  ''' </summary>
  Private Sub UpdateInfoProfile(ByVal aNewInfoProfile As RequestTemplateInfoProfileFullDTO, ByVal aOldInfoProfile As RequestTemplateInfoProfileFullDTO,
                                ByVal aItemFromDb As RnD.Model.EF.RndvRtIp)

    Dim fComparer = CompareObjectsUtils.GetObjectComparer(GetType(RequestTemplateInfoProfileFullDTO))
    Dim lOldInfoProfile As New RequestTemplateInfoProfileFullDTO
    If aOldInfoProfile IsNot Nothing Then
      lOldInfoProfile = aOldInfoProfile
    Else
      CustomMapper.Map(aItemFromDb, lOldInfoProfile)
    End If
    Dim fResult As ComparisonResult = fComparer.Compare(aNewInfoProfile, lOldInfoProfile)

    If fResult.Differences.Any = True Then
      Dim fInfoProfile = New RequestTemplateInfoProfileFullDTO
      CustomMapper.Map(aItemFromDb, fInfoProfile)
      ' fInfoProfile starts as a copy of the database row before SetObjectDifferenceOnly applies
      ' the comparison result to it; the three-state fields are then set from the new DTO, NotSet
      ' becoming NotSpecified.
      fResult.SetObjectDifferenceOnly(fInfoProfile)
      fInfoProfile.InheritAttributes = If(aNewInfoProfile.InheritAttributes = ThreeState.NotSet, ThreeState.NotSpecified, aNewInfoProfile.InheritAttributes)
      fInfoProfile.IsProtected = If(aNewInfoProfile.IsProtected = ThreeState.NotSet, ThreeState.NotSpecified, aNewInfoProfile.IsProtected)

      ' SEQ is part of the lookup key, so a changed sequence removes the row and adds a new one:
      ' sequence 2 changing to 3 removes the row at 2 and adds one at 3, first copying every
      ' column but SEQ from the old row and then mapping the combined values over them.
      If fInfoProfile.Sequence.Value <> aItemFromDb.SEQ Then
        Dim fNewInfoProfile = New RnD.Model.EF.RndvRtIp With {
          .FREQ_TP = aItemFromDb.FREQ_TP,
          .FREQ_UNIT = aItemFromDb.FREQ_UNIT,
          .FREQ_VAL = aItemFromDb.FREQ_VAL,
          .HIDDEN = aItemFromDb.HIDDEN,
          .INHERIT_AU = aItemFromDb.INHERIT_AU,
          .INVERT_FREQ = aItemFromDb.INVERT_FREQ,
          .IP = aItemFromDb.IP,
          .IP_VERSION = aItemFromDb.IP_VERSION,
          .IMG_LINK = aItemFromDb.IMG_LINK,
          .IS_PROTECTED = aItemFromDb.IS_PROTECTED,
          .LAST_CNT = aItemFromDb.LAST_CNT,
          .LAST_SCHED = aItemFromDb.LAST_SCHED,
          .LAST_VAL = aItemFromDb.LAST_VAL,
          .RT = aItemFromDb.RT,
          .VERSION = aItemFromDb.VERSION,
          .POSITION = aItemFromDb.POSITION
        }

        ' The removed row is marked U rather than D, and the re-added row is marked U as well, so
        ' both halves record as an update.
        aItemFromDb.WHAT = What.U.ToString()
        Session.Context.RndvRtIp.RemoveFast(Session.Context, aItemFromDb)

        CustomMapper.Map(fInfoProfile, fNewInfoProfile)
        If fNewInfoProfile.FREQ_TP = FrequencyType.TimeBased Then
          fNewInfoProfile.LAST_SCHED = If(fNewInfoProfile.LAST_SCHED, TimeZone.ClientTimeZoneNow)
        End If

        fNewInfoProfile.FREQ_UNIT = If(fNewInfoProfile.FREQ_TP = FrequencyType.CountBased, "rq", fNewInfoProfile.FREQ_UNIT)

        fNewInfoProfile.WHAT = What.U.ToString()
        Session.Context.RndvRtIp.AddFast(Session.Context, fNewInfoProfile)

      Else
        ' Same sequence: the combined values are mapped straight onto the tracked row.
        CustomMapper.Map(fInfoProfile, aItemFromDb)
        aItemFromDb.FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "rq", aItemFromDb.FREQ_UNIT)
      End If
    End If

    ' The row is fetched again by the new DTO's key so that, after a sequence change, attributes
    ' and audit go to the re-added row.
    Dim fRndvRtIp = Session.Context.RndvRtIp.FindFast(Session.Context, aNewInfoProfile.RT, aNewInfoProfile.Version, aNewInfoProfile.IP, aNewInfoProfile.Sequence)

    ' Attributes are reconciled even when no field differed; either side without attributes is
    ' passed as an empty list.
    Attributes.Update(If(aNewInfoProfile.Attributes IsNot Nothing, aNewInfoProfile.Attributes.ToList, New List(Of AttributeDTO)),
                      If(lOldInfoProfile.Attributes IsNot Nothing, lOldInfoProfile.Attributes.ToList, New List(Of AttributeDTO)), fRndvRtIp)
    ' After a sequence change the audit goes to the re-added row, not to the removed one.
    Dim fAuditItem As RnD.Model.EF.RndvRtIp = If(fRndvRtIp IsNot Nothing, fRndvRtIp, aItemFromDb)
    fAuditItem.WHAT = What.U.ToString
    ' The short description is resolved as in AddDescriptionToAudit, but the audit is written for
    ' fAuditItem, which may be the re-added row.
    Dim fRndvIp = New NavigableRndvRtIp(Session, aItemFromDb, True).RndvIp
    If fRndvIp Is Nothing Then
      fRndvIp = Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = aItemFromDb.IP)
    End If
    Dim fDescription As String = If(fRndvIp IsNot Nothing, fRndvIp.SHORT_DESC, Nothing)
    Dim fAdditionalDataString As New Dictionary(Of String, Object)
    fAdditionalDataString.Add("IP_SHORT_DESC", fDescription)

    fAuditItem.SetAuditWhatDescription(fAuditItem.WHAT, Session, Nothing, fAdditionalDataString)

  End Sub

  ''' <summary>
  ''' Each linked info profile is mapped whole, then its Sequence is replaced by the link's SEQ, so
  ''' the same IP linked twice yields two entries told apart by sequence.
  ''' </summary>
  Private Function GetInfoProfiles(ByVal aRequestTemplateId As Decimal?, ByVal aRequesTemplatetVersion As Decimal?) As IQueryable(Of InfoProfileFullDTO)

    Dim fRequestTemplate As RequestTemplateRecord = GetRequestTemplate(aRequestTemplateId, aRequesTemplatetVersion)
    Dim infoProfiles As New List(Of InfoProfileFullDTO)

    For Each context As RnD.Model.EF.RndvRtIp In fRequestTemplate.RndvRtIp

      Dim fsourceInfoProfile As RnD.Model.EF.RndvIp = New RnD.BusinessLayer.EF.Navigable.NavigableRndvRtIp(Session, context, True).RndvIp
      If fsourceInfoProfile Is Nothing Then
        Throw New RnD.BusinessLayer.EF.Exceptions.InconsistencyException(GetTranslatedException("InfoProfileNotFound"))
      End If

      Dim infoProfile As New InfoProfileFullDTO
      CustomMapper.Map(fsourceInfoProfile, infoProfile)
      infoProfile.Sequence = context.SEQ
      infoProfiles.Add(infoProfile)
    Next context

    Return infoProfiles.AsQueryable
  End Function

  ''' <summary>
  ''' Throws BusinessException when the template version does not exist; every read method depends
  ''' on this check.
  ''' </summary>
  Private Function GetRequestTemplate(ByVal aRequestTemplateId As Decimal?, ByVal aRequestTypeVersion As Decimal?) As RequestTemplateRecord

    Dim fRndvRt As RequestTemplateRecord = Session.Context.RndvRt.FindFast(Session.Context, aRequestTemplateId, aRequestTypeVersion)

    If fRndvRt Is Nothing Then
      Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("RequestTemplateNotFound"))
    End If

    Return fRndvRt

  End Function

#End Region

#Region "Properties"

  ''' <summary>
  ''' Created on first use and reused for every later attribute update.
  ''' </summary>
  Private ReadOnly Property Attributes As RequestTemplateInfoProfileAttributes
    Get
      If mRequestTemplateInfoProfileAttributes Is Nothing Then
        mRequestTemplateInfoProfileAttributes = New RequestTemplateInfoProfileAttributes(Session)
      End If
      Return mRequestTemplateInfoProfileAttributes
    End Get
  End Property

  Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
    Get
      If mTimeZone Is Nothing Then
        mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
      End If

      Return mTimeZone
    End Get
  End Property

  ''' <summary>
  ''' Passes the row's current WHAT to the audit, so callers set WHAT first; the info profile's
  ''' short description goes under IP_SHORT_DESC and stays Nothing when no info profile is found.
  ''' </summary>
  Private Sub AddDescriptionToAudit(aRndvRtIp As RnD.Model.EF.RndvRtIp)
    Dim fDescription As String = Nothing

    Dim fRndvIp = New Navigable.NavigableRndvRtIp(Session, aRndvRtIp, True).RndvIp
    If fRndvIp Is Nothing Then
      fRndvIp = Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = aRndvRtIp.IP)
      If fRndvIp IsNot Nothing Then
        fDescription = fRndvIp.SHORT_DESC
      End If
    Else
      fDescription = fRndvIp.SHORT_DESC
    End If
    Dim fAdditionalDataString As New Dictionary(Of String, Object)
    fAdditionalDataString.Add("IP_SHORT_DESC", fDescription)
    aRndvRtIp.SetAuditWhatDescription(aRndvRtIp.WHAT, Session, Nothing, fAdditionalDataString)

  End Sub
#End Region

End Class
End Namespace
