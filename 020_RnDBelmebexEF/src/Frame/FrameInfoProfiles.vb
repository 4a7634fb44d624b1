' Reads and saves the links between frames and info profiles (RndvFrIp rows) through the session's
' EF context. GetFullRelations loads one frame, maps each of its links to a DTO, fills gaps from
' the linked info profile, adds attribute headers and translations, and sorts by position. Update
' assigns sequences and positions to new items and calls Save only when the new and old lists
' differ. Save pairs each new item with its old counterpart, adds or updates it, then deletes the
' old items left unpaired. Link rows it adds, edits or removes get a WHAT value and an audit text
' built from the info profile's short description.
Imports KellermanSoftware.CompareNetObjects

Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces.Belmebex.Frame
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Utilities

Namespace Frame
Public Class FrameInfoProfiles
  Inherits BusinessObject
  Implements IFrameInfoProfiles


#Region "Private Variables"
    Private mFrameInfoProfileAssembler As FrameInfoProfileAssembler
    Private mFrameInfoProfileAttributes As FrameInfoProfileAttributes
#End Region

#Region "Constructor"
    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Created on first use and reused for the lifetime of this object.
    ''' </summary>
    Private ReadOnly Property InfoProfileAssembler As FrameInfoProfileAssembler
        Get
            If mFrameInfoProfileAssembler Is Nothing Then
                mFrameInfoProfileAssembler = New FrameInfoProfileAssembler()
            End If
            Return mFrameInfoProfileAssembler
        End Get
    End Property
    ''' <summary>
    ''' Created on first use with the current session; Save, AddInfoProfile and UpdateInfoProfile
    ''' share this one instance.
    ''' </summary>
    Private ReadOnly Property Attributes As FrameInfoProfileAttributes
        Get
            If mFrameInfoProfileAttributes Is Nothing Then
                mFrameInfoProfileAttributes = New FrameInfoProfileAttributes(Session)
            End If
            Return mFrameInfoProfileAttributes
        End Get
    End Property
#End Region

#Region "Methods"


#Region "GetFull"

    ''' <summary>
    ''' Returns every frame whose ACTIVE flag is true, mapped through FrameAssembler.RndvFr_FullDto.
    ''' The query runs once, at ToList, and the results are copied into a new list.
    ''' </summary>
    Friend Function GetFull() As IEnumerable(Of FrameFullDTO) Implements IFrameInfoProfiles.GetFull
        Dim lDtos As New List(Of FrameFullDTO)

        For Each lDto As FrameFullDTO In (From lUvfr In Session.Context.RndvFr
                                          Where lUvfr.ACTIVE = NullableBool.True).Select(FrameAssembler.RndvFr_FullDto).ToList()
            lDtos.Add(lDto)
        Next

        Return lDtos
    End Function

    ''' <summary>
    ''' Throws BusinessException through GetFrame when no frame matches the id, version and context.
    ''' Each link of the frame becomes one DTO.
    ''' </summary>
    Friend Function GetFullRelations(aFrameId As Decimal, aFrameVersion As Decimal, aFrameContext As Decimal) As IQueryable(Of FrameInfoProfileFullDTO) Implements IFrameInfoProfiles.GetFullRelations
        Dim lFrame As RndvFr = GetFrame(aFrameId, aFrameVersion, aFrameContext)
        Dim lInfoProfiles As New List(Of FrameInfoProfileFullDTO)
        For Each lFrIpItem In lFrame.RndvFrIp
            Dim lNewInfoProfile As New FrameInfoProfileFullDTO
            lNewInfoProfile = InfoProfileAssembler.Map(lFrIpItem)
            ' If navigation finds no info profile, the profile is searched by IP alone. If that
            ' also fails, the link refers to a missing profile and InconsistencyException is
            ' thrown.
            Dim lInfoProfile As RndvIp = (New Navigable.NavigableRndvFrIp(Session, lFrIpItem, True)).RndvIp
            If lInfoProfile Is Nothing Then
                ' This fallback takes the first profile with the same IP, whatever its version.
                ' Only the short description is copied from it.
                Dim lInfoProfileFromDatabase = Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = lFrIpItem.IP)
                If lInfoProfileFromDatabase Is Nothing Then
                    Dim lMessage = String.Format(GetTranslatedException("InfoProfileReferencedFrame"))
                    Throw New InconsistencyException(lMessage)
                End If
                lNewInfoProfile.ShortDescription = lInfoProfileFromDatabase.SHORT_DESC
            Else
                lNewInfoProfile.Description = lInfoProfile.DESCRIPTION
                lNewInfoProfile.ShortDescription = lInfoProfile.SHORT_DESC
                ' A display title already on the link is kept. Otherwise DSP_TITLE is used, or
                ' DESCRIPTION when DSP_TITLE is Nothing.
                If lNewInfoProfile.DisplayTitle Is Nothing Then
                    If lInfoProfile.DSP_TITLE Is Nothing Then
                        lNewInfoProfile.DisplayTitle = lInfoProfile.DESCRIPTION
                    Else
                        lNewInfoProfile.DisplayTitle = lInfoProfile.DSP_TITLE
                    End If
                End If
                ' The link's own image link wins. AddInfoProfile stores Nothing when the link's
                ' value equals the profile's, so here the profile's value is read back.
                If lNewInfoProfile.ImageLink Is Nothing Then
                    lNewInfoProfile.ImageLink = lInfoProfile.IMG_LINK
                End If
            End If
            lNewInfoProfile.Attributes = New FrameInfoProfileAttributes(Session).GetHeaders(aFrameId, aFrameVersion, lNewInfoProfile.IP, lFrIpItem.IP_VERSION, lFrIpItem.SEQ)
            lNewInfoProfile.Translations = MultiLanguage.GetTranslations(lNewInfoProfile)
            lNewInfoProfile.LocalizableProperties = MultiLanguage.GetProperties(lNewInfoProfile)
            ' An IP_Version of -1 marks a link that follows the profile's current version. Save
            ' turns UseCurrentVersion back into -1.
            lNewInfoProfile.UseCurrentVersion = lNewInfoProfile.IP_Version = -1
            lInfoProfiles.Add(lNewInfoProfile)

        Next
        ' The sort uses the in-memory list, so the returned IQueryable evaluates further operators
        ' in memory, not against the database.
        Return lInfoProfiles.OrderBy(Function(aX) aX.Position).AsQueryable()

    End Function

#End Region

#Region "Update"
    ''' <summary>
    ''' Sequences and positions are assigned before the comparison, so the compared and saved items
    ''' already carry them. Save matches items and looks up rows by Sequence.
    ''' </summary>
    Friend Sub Update(aNewInfoProfiles As List(Of FrameInfoProfileFullDTO), aOldInfoProfiles As List(Of FrameInfoProfileFullDTO), aParentId As Decimal?, aParentVersion As Decimal?, aParentContext As Decimal, aParentValue As String)
        SequenceCalculator.AssignSequenceToNewItems(aNewInfoProfiles)

        SequenceCalculator.AssignPositionToNewItems(aNewInfoProfiles)

        SequenceCalculator.VerifyAndUpdatePositions(aNewInfoProfiles, True)

        Dim lCompareLogic = CompareObjectsUtils.GetObjectComparer()
        Dim lComparisonResult = lCompareLogic.Compare(aNewInfoProfiles, aOldInfoProfiles)
        ' When the two lists are equal, nothing is written.
        If (Not lComparisonResult.Differences.Any()) Then

        Else
            ' Save removes matched entries from aOldInfoProfiles, so the caller's old list is
            ' changed by this call.
            Save(aNewInfoProfiles, aOldInfoProfiles, aParentId, aParentVersion, aParentContext, aParentValue)

        End If
    End Sub

    Private Sub Save(aNewInfoProfiles As ICollection(Of FrameInfoProfileFullDTO), aOldInfoProfiles As ICollection(Of FrameInfoProfileFullDTO), aParentId As Decimal?, aParentVersion As Decimal?, aParentContext As Decimal, aParentValue As String)
        For Each lNewInfoProfile In aNewInfoProfiles
            ' UseCurrentVersion overrides any concrete version, for example IP_Version 3 becomes
            ' -1, before matching and saving.
            If lNewInfoProfile.UseCurrentVersion AndAlso lNewInfoProfile.IP_Version <> -1 Then
                lNewInfoProfile.IP_Version = -1
            End If
            ' An old item matches on frame, version, IP, sequence and frame context. With
            ' duplicates, only the first one is paired.
            Dim lOldInfoProfile = aOldInfoProfiles.FirstOrDefault(Function(aX) aX.FR.Equals(lNewInfoProfile.FR) AndAlso
                                                              aX.Version.Equals(lNewInfoProfile.Version) AndAlso
                                                              aX.IP.Equals(lNewInfoProfile.IP) AndAlso
                                                              aX.Sequence.Equals(lNewInfoProfile.Sequence) AndAlso
                                                              aX.FrameContext.Equals(lNewInfoProfile.FrameContext))
            ' The database row is found with the parent's keys, not the DTO's FR and Version.
            ' Whether it exists decides between add and update.
            Dim lItemFromDb = Session.Context.RndvFrIp.FindFast(Session.Context, aParentId, aParentVersion, aParentContext, lNewInfoProfile.IP, lNewInfoProfile.Sequence)
            If ((Not lOldInfoProfile Is Nothing)) Then
                ' After this loop, aOldInfoProfiles holds only old items with no new counterpart,
                ' and the next loop deletes them.
                aOldInfoProfiles.Remove(lOldInfoProfile)
            End If
            AddOrUpdate(lNewInfoProfile, lOldInfoProfile, lItemFromDb, aParentId, aParentVersion, aParentValue, aParentContext)
        Next
        For Each lOldInfoProfile In aOldInfoProfiles
            ' Old items of the same frame but in another context are skipped and left in the
            ' database.
            If aParentId = lOldInfoProfile.FR AndAlso
                aParentContext <> lOldInfoProfile.FrameContext Then Continue For
            Dim lInfoProfileFromDb = New With {
                .lItemFromDatabase = Session.Context.RndvFrIp.FindFast(Session.Context, aParentId, aParentVersion, aParentContext, lOldInfoProfile.IP, lOldInfoProfile.Sequence),
                .lAttributes = lOldInfoProfile.Attributes
            }
            If (lInfoProfileFromDb.lItemFromDatabase IsNot Nothing) Then
                ' WHAT and the audit text are set on the row before it is removed from the
                ' context.
                lInfoProfileFromDb.lItemFromDatabase.WHAT = What.Removed.ToString()
                AddDescriptionToAudit(lInfoProfileFromDb.lItemFromDatabase)
                Session.Context.RndvFrIp.Remove(lInfoProfileFromDb.lItemFromDatabase)
                If (lInfoProfileFromDb.lAttributes IsNot Nothing AndAlso lInfoProfileFromDb.lAttributes.Any()) Then
                    ' Passing an empty new list with the old attributes as the old list makes the
                    ' attribute logic treat all of them as removed.
                    Attributes.Update(New List(Of AttributeDTO), lInfoProfileFromDb.lAttributes.ToList(), lInfoProfileFromDb.lItemFromDatabase)
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' On the update path lNewRndvFrIp stays Nothing, so the translation update receives no entity.
    ''' </summary>
    Private Sub AddOrUpdate(aNewInfoProfile As FrameInfoProfileFullDTO, aOldInfoProfile As FrameInfoProfileFullDTO, aItemFromDb As RndvFrIp, aParentId As Decimal?, aParentVersion As Decimal?, aParentValue As String, aParentContext As Decimal)
        Dim lNewRndvFrIp As RndvFrIp = Nothing
        If aItemFromDb Is Nothing Then
            lNewRndvFrIp = AddInfoProfile(aNewInfoProfile, aParentId, aParentVersion, aParentValue, aParentContext)
        Else
            UpdateInfoProfile(aNewInfoProfile, aOldInfoProfile, aItemFromDb)
        End If

        MultiLanguage.UpdateTranslationsOfEntity(aNewInfoProfile, lNewRndvFrIp)
    End Sub

#Region "AddInfoProfile"
    ''' <summary>
    ''' Reading .Value on aParentId, aParentVersion, IP, IP_Version or Sequence throws
    ''' InvalidOperationException when that value is Nothing.
    ''' </summary>
    Private Function AddInfoProfile(aInfoProfile As FrameInfoProfileFullDTO, aParentId As Decimal?, aParentVersion As Decimal?, aParentValue As String, aParentContext As Decimal) As RndvFrIp
        Dim lFrIp = New RndvFrIp()

        lFrIp.FR = aParentId.Value
        lFrIp.FR_VERSION = aParentVersion.Value
        lFrIp.FR_VALUE = aParentValue
        lFrIp.CONTEXT = aParentContext
        lFrIp.IP = aInfoProfile.IP.Value
        lFrIp.IP_VERSION = aInfoProfile.IP_Version.Value
        ' An Undefined frequency type is stored as CountBased. For a TimeBased type, the stored
        ' unit is always the fixed value "sp", whatever unit the DTO holds.
        lFrIp.FREQ_TP = If(aInfoProfile.FrequencyType = FrequencyType.Undefined, FrequencyType.CountBased, aInfoProfile.FrequencyType)
        lFrIp.FREQ_UNIT = If(aInfoProfile.FrequencyType = FrequencyType.TimeBased, "sp", aInfoProfile.FrequencyUnit)
        lFrIp.FREQ_VAL = aInfoProfile.FrequencyValue
        ' ThreeState.Undefined is stored as No, here and in UpdateInfoProfile.
        lFrIp.INHERIT_AU = If(aInfoProfile.InheritAttributes = ThreeState.Undefined, ThreeState.No, aInfoProfile.InheritAttributes)
        lFrIp.IS_PROTECTED = If(aInfoProfile.IsProtected = ThreeState.Undefined, ThreeState.No, aInfoProfile.IsProtected)
        lFrIp.LAST_CNT = aInfoProfile.LastCount
        lFrIp.LAST_SCHED = aInfoProfile.LastScheduled
        lFrIp.LAST_VAL = aInfoProfile.LastValue
        lFrIp.IMG_LINK = aInfoProfile.ImageLink
        lFrIp.SEQ = aInfoProfile.Sequence.Value
        lFrIp.POSITION = aInfoProfile.Position
        Dim lInfoProfile As RndvIp = (New Navigable.NavigableRndvFrIp(Session, lFrIp, True)).RndvIp
        ' An image link equal to the profile's own image link is stored as Nothing, so the link
        ' keeps only values that differ from its profile.
        If ((Not lInfoProfile Is Nothing) AndAlso (Not lFrIp.IMG_LINK Is Nothing) AndAlso
            lFrIp.IMG_LINK.Equals(lInfoProfile.IMG_LINK)) Then
            lFrIp.IMG_LINK = Nothing
        End If
        lFrIp.WHAT = What.Added.ToString()

        ' WHAT must be set before this call, because AddDescriptionToAudit reads it.
        AddDescriptionToAudit(lFrIp)

        Session.Context.RndvFrIp.AddFast(Session.Context, lFrIp)

        ' Each attribute is given the parent frame keys. Passing an empty old list makes the
        ' attribute logic treat all of them as new.
        If (aInfoProfile.Attributes IsNot Nothing AndAlso aInfoProfile.Attributes.Any()) Then

            Dim lAttributes = aInfoProfile.Attributes.ToList()
            For Each lAttribute In lAttributes
                lAttribute.ParentId = aParentId
                lAttribute.ParentVersion = aParentVersion
                lAttribute.Context = aParentContext
            Next

            ' This lookup uses the DTO's FrameContext, while the row above was written with
            ' aParentContext.
            Dim lRndvFrIp = Session.Context.RndvFrIp.FindFast(Session.Context, aParentId, aParentVersion, aInfoProfile.FrameContext, aInfoProfile.IP, aInfoProfile.Sequence)

            Attributes.Update(lAttributes, New List(Of AttributeDTO), lRndvFrIp)
        End If
        Return lFrIp
    End Function
#End Region

#Region "UpdateTrProf"
    ''' <summary>
    ''' The old state comes from the caller's matched DTO. When there is none, it is mapped from the
    ''' database row.
    ''' </summary>
    Private Sub UpdateInfoProfile(aNewInfoProfile As FrameInfoProfileFullDTO, aOldInfoProfile As FrameInfoProfileFullDTO, aItemFromDb As RndvFrIp)
        Dim lCompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(FrameInfoProfileFullDTO))
        Dim lOldInfoProfile = New FrameInfoProfileFullDTO()
        If aOldInfoProfile IsNot Nothing Then
            lOldInfoProfile = aOldInfoProfile
        Else
            lOldInfoProfile = InfoProfileAssembler.Map(aItemFromDb)
        End If
        Dim lComparisonResult = lCompareLogic.Compare(aNewInfoProfile, lOldInfoProfile)

        If lComparisonResult.Differences.Any() Then
            Dim lNewInfoProfileDb = InfoProfileAssembler.Map(aItemFromDb)

            ' The differences found are applied to a DTO freshly mapped from the row. Undefined
            ' flags are then stored as No, as in AddInfoProfile.
            lComparisonResult.SetObjectDifferenceOnly(lNewInfoProfileDb)

            lNewInfoProfileDb.InheritAttributes = If(aNewInfoProfile.InheritAttributes = ThreeState.Undefined, ThreeState.No, aNewInfoProfile.InheritAttributes)
            lNewInfoProfileDb.IsProtected = If(aNewInfoProfile.IsProtected = ThreeState.Undefined, ThreeState.No, aNewInfoProfile.IsProtected)
            ' SEQ is one of the values FindFast looks rows up by. A changed sequence therefore
            ' replaces the row instead of editing it: key and frequency fields are copied, the old
            ' row is marked and removed, and the mapped copy is added.
            If (lNewInfoProfileDb.Sequence.Value <> aItemFromDb.SEQ) Then
                Dim lnewFrIp = New RndvFrIp() With {
                    .FREQ_TP = aItemFromDb.FREQ_TP,
                    .FREQ_UNIT = aItemFromDb.FREQ_UNIT,
                    .FREQ_VAL = aItemFromDb.FREQ_VAL,
                    .INHERIT_AU = aItemFromDb.INHERIT_AU,
                    .IP = aItemFromDb.IP,
                    .IP_VERSION = aItemFromDb.IP_VERSION,
                    .LAST_CNT = aItemFromDb.LAST_CNT,
                    .LAST_SCHED = aItemFromDb.LAST_SCHED,
                    .LAST_VAL = aItemFromDb.LAST_VAL,
                    .FR = aItemFromDb.FR,
                    .FR_VERSION = aItemFromDb.FR_VERSION,
                    .CONTEXT = aItemFromDb.CONTEXT,
                    .POSITION = aItemFromDb.POSITION
                }
                aItemFromDb.WHAT = What.EditedSProperty.ToString()
                Session.Context.RndvFrIp.RemoveFast(Session.Context, aItemFromDb)
                ' The mapping then overwrites the copied fields with the merged DTO values.
                ' FREQ_UNIT is forced to "sp" for TimeBased rows, as on insert.
                InfoProfileAssembler.Map(lNewInfoProfileDb, lnewFrIp)
                lnewFrIp.FREQ_UNIT = If(lnewFrIp.FREQ_TP = FrequencyType.TimeBased, "sp", lnewFrIp.FREQ_UNIT)
                lnewFrIp.WHAT = What.EditedSProperty.ToString()

                Session.Context.RndvFrIp.AddFast(Session.Context, lnewFrIp)
            Else
                InfoProfileAssembler.Map(lNewInfoProfileDb, aItemFromDb)
                aItemFromDb.FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.TimeBased, "sp", aItemFromDb.FREQ_UNIT)
            End If


        End If
        ' This lookup uses the DTO's own keys and its possibly new Sequence, so after a sequence
        ' change it finds the newly added row.
        Dim lRndvFrIp = Session.Context.RndvFrIp.FindFast(Session.Context, aNewInfoProfile.FR, aNewInfoProfile.Version, aNewInfoProfile.FrameContext, aNewInfoProfile.IP, aNewInfoProfile.Sequence)
        Attributes.Update(If(aNewInfoProfile.Attributes IsNot Nothing, aNewInfoProfile.Attributes.ToList(), New List(Of AttributeDTO)),
                        If(lOldInfoProfile.Attributes IsNot Nothing, lOldInfoProfile.Attributes.ToList(), New List(Of AttributeDTO)),
                        lRndvFrIp)

        ' WHAT and the audit text are set even when no field differed. After a sequence change,
        ' they land on the removed row.
        aItemFromDb.WHAT = What.EditedSProperty.ToString()
        AddDescriptionToAudit(aItemFromDb)

    End Sub

#End Region

#End Region

#Region "GetFrame"

    ''' <summary>
    ''' Throws BusinessException with the translated "FrameTypeNotFound" message when no frame
    ''' matches.
    ''' </summary>
    Private Function GetFrame(aFrameId As Decimal?, aFrameVersion As Decimal?, aFrameContext As Decimal) As RndvFr
        Dim lFrame = Session.Context.RndvFr.FindFast(Session.Context, aFrameId, aFrameVersion, aFrameContext)

        If (lFrame Is Nothing) Then
            Throw New BusinessException(GetTranslatedException("FrameTypeNotFound"))
        End If
        Return lFrame

    End Function
#End Region

#Region "Assign Audit Description"
    ''' <summary>
    ''' The profile comes from navigation, or else from the first profile with the same IP. Its
    ''' short description is passed under the key IP_SHORT_DESC with the row's current WHAT, so
    ''' every caller sets WHAT first.
    ''' </summary>
    Private Sub AddDescriptionToAudit(aFrIp As RndvFrIp)
        Dim lIP As RndvIp = (New Navigable.NavigableRndvFrIp(Session, aFrIp, True)).RndvIp
        If lIP Is Nothing Then
            lIP = Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = aFrIp.IP)
        End If
        Dim lIP_DESC As String = lIP.SHORT_DESC
        Dim lDictionary As New Dictionary(Of String, Object)
        lDictionary.Add("IP_SHORT_DESC", lIP_DESC)

        aFrIp.SetAuditWhatDescription(aFrIp.WHAT, Session, Nothing, lDictionary)
    End Sub


#End Region


#End Region
End Class

End Namespace
