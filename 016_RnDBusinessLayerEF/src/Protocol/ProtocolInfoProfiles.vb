Imports System.Data.Entity
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Protocol

    Public Class ProtocolInfoProfiles
        Inherits BusinessObject
        Implements IProtocolInfoProfiles

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub


#Region "PROPERTIES"

        Private mProtocolInfoProfileAttributes As ProtocolInfoProfileAttributes
        Private ReadOnly Property Attributes As ProtocolInfoProfileAttributes
            Get
                If (mProtocolInfoProfileAttributes Is Nothing) Then mProtocolInfoProfileAttributes = New ProtocolInfoProfileAttributes(Session)
                Return mProtocolInfoProfileAttributes
            End Get
        End Property
#End Region

#Region "PUBLIC FUNCTIONS"

        ''' <summary>
        '''     Update a <see cref="RndvPtIp">Protocol Info Profiles</see> related to a specific
        '''     protocol with the one in the db
        ''' </summary>
        Friend Sub Update(ByVal aNewInfoProfiles As List(Of ProtocolInfoProfileDTO),
                          ByVal aOldInfoProfiles As List(Of ProtocolInfoProfileDTO),
                          ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            ' Save runs only when the two lists differ. With no differences, nothing is added,
            ' changed or deleted.
            Dim lObjectComparer = CompareObjectsUtils.GetObjectComparer()
            Dim lCompareresult As ComparisonResult = lObjectComparer.Compare(aNewInfoProfiles, aOldInfoProfiles)

            If (lCompareresult.Differences.Any()) Then
                Save(aNewInfoProfiles, aOldInfoProfiles, aParentId, aParentVersion)
            End If
        End Sub

        ''' <summary>
        '''     Get the Info profiles with Name and Description for the given protocol
        ''' </summary>
        ''' <param name = "aProtocolId">id of Protocol</param>
        ''' <param name = "aProtocolVersion">version of protocol</param>
        Friend Function GetFullRelations(ByVal aProtocolId As Decimal?,
                                         ByVal aProtocolVersion As Decimal?) As IQueryable(Of ProtocolInfoProfileDTO) _
            Implements IProtocolInfoProfiles.GetFullRelations

            Dim lProtocol As RndvPt = GetProtocol(aProtocolId, aProtocolVersion)
            Dim lProtocolInfoProfiles As New List(Of ProtocolInfoProfileDTO)
            For Each lRndvPtIp As RndvPtIp In lProtocol.RndvPtIp
                Dim lItem As New ProtocolInfoProfileDTO
                Map(lRndvPtIp, lItem)

                ' A link whose info profile cannot be loaded stops the whole listing with an
                ' InconsistencyException instead of skipping that entry.
                Dim lInfoProfile As RndvIp = (New NavigableRndvPtIp(Session, lRndvPtIp, True)).RndvIp
                If (lInfoProfile Is Nothing) Then
                    Throw New InconsistencyException(
                        String.Format(GetTranslatedException("InfoProfileNotFound")))
                End If

                lItem.Attributes = (New ProtocolInfoProfileAttributes(Session)).GetHeaders(lItem.Protocol, lItem.Version,
                                                                                           lItem.InfoProfile, -1)

                lItem.ShortDescription = lInfoProfile.SHORT_DESC
                ' A version of -1 means the link follows the info profile's current version; see
                ' the forcing step in Save.
                lItem.UseCurrentVersion = (lItem.InfoProfileVersion = -1)
                lProtocolInfoProfiles.Add(lItem)
            Next
            Return lProtocolInfoProfiles.AsQueryable
        End Function

#End Region

#Region "PRIVATE FUNCTIONS"

        ''' <summary>
        '''     Saves the info profiles related to a protocol,
        '''     add the non existing ones or update the existing ones
        ''' </summary>
        ''' <param name = "aNewInfoProfiles">Info Profiles to save</param>>
        ''' <param name = "aOldInfoProfiles">Info Profiles to delete</param>>
        ''' <param name = "aParentId">id of Protocol related to this Info profile</param>
        ''' <param name = "aParentVersion">version of Protocol related to this Info Profile</param>
        Private Sub Save(ByVal aNewInfoProfiles As IEnumerable(Of ProtocolInfoProfileDTO),
                         ByVal aOldInfoProfiles As ICollection(Of ProtocolInfoProfileDTO),
                         ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            For Each lNewInfoProfile As ProtocolInfoProfileDTO In aNewInfoProfiles
                If (lNewInfoProfile.InfoProfile IsNot Nothing AndAlso
                    lNewInfoProfile.InfoProfile <> -1) Then
                    ' Every link to a real info profile is forced to version -1. GetFullRelations
                    ' reads -1 as UseCurrentVersion. This also rewrites the caller's DTO before
                    ' the lookup below, so the lookup searches with -1.
                    lNewInfoProfile.InfoProfileVersion = -1
                End If
                ' Old and new entries are paired on protocol, version, info profile and sequence.
                ' Frequency fields are not part of the pairing.
                Dim lOldInfoProfile As ProtocolInfoProfileDTO =
                        aOldInfoProfiles.FirstOrDefault(Function(aX) aX.Protocol.Equals(lNewInfoProfile.Protocol) AndAlso
                                                            aX.Version.Equals(lNewInfoProfile.Version) AndAlso
                                                            aX.InfoProfile.Equals(lNewInfoProfile.InfoProfile) AndAlso
                                                            aX.Sequence.Equals(lNewInfoProfile.Sequence))
                ' A stored row is found only if all seven values match; FrequencyValue and LastCount
                ' are taken from the paired old entry when there is one. With no match, AddOrUpdate
                ' inserts a new link.
                Dim lItemFromDatabase As RndvPtIp = Session.Context.RndvPtIp.FindFast(Session.Context,
                                                                                      aParentId, aParentVersion,
                                                                                      lNewInfoProfile.InfoProfile,
                                                                                      lNewInfoProfile.InfoProfileVersion,
                                                                                      lNewInfoProfile.Sequence,
                                                                                      If(lOldInfoProfile IsNot Nothing, lOldInfoProfile.FrequencyValue, lNewInfoProfile.FrequencyValue),
                                                                                      If(lOldInfoProfile IsNot Nothing, lOldInfoProfile.LastCount, lNewInfoProfile.LastCount))

                ' Paired entries are taken out of the caller's old list, so after the loop it
                ' holds only the links to delete. This mutates the list that was passed in.
                If (lOldInfoProfile IsNot Nothing) Then aOldInfoProfiles.Remove(lOldInfoProfile)
                AddOrUpdate(lNewInfoProfile, lOldInfoProfile, lItemFromDatabase, aParentId, aParentVersion)
            Next

            'remove the RnDvPtIp that are in the DB and have not been marked as new or modified 
            For Each lItemFromDatabase As RndvPtIp In (aOldInfoProfiles.[Select](
                Function(lOldInfoProfile) Session.Context.RndvPtIp.FindFast(Session.Context,
                                                                            aParentId, aParentVersion,
                                                                            lOldInfoProfile.InfoProfile,
                                                                            lOldInfoProfile.InfoProfileVersion,
                                                                            lOldInfoProfile.Sequence,
                                                                            lOldInfoProfile.FrequencyValue,
                                                                            lOldInfoProfile.LastCount)) _
                       .Where(Function(aX) aX IsNot Nothing))
                lItemFromDatabase.WHAT = What.Remove.ToString()
                Session.Context.RndvPtIp.Remove(lItemFromDatabase)
            Next

        End Sub

        ''' <summary>
        '''     Add or update a link info profile-protocol
        ''' </summary>
        ''' <param name = "aNewInfoProfile">Info profile to save</param>
        ''' <param name = "aOldInfoProfile">Old Info profile </param>
        ''' <param name = "aItemFromDb">Info profile from DB </param>
        ''' <param name = "aParentId">id of Protocol related to this Info profile</param>
        ''' <param name = "aParentVersion">version of Protocol related to this Info Profile</param>
        Private Sub AddOrUpdate(ByVal aNewInfoProfile As ProtocolInfoProfileDTO,
                                ByVal aOldInfoProfile As ProtocolInfoProfileDTO, ByVal aItemFromDb As RndvPtIp,
                                ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            If aItemFromDb Is Nothing Then
                AddInfoProfile(aNewInfoProfile, aParentId, aParentVersion)
            Else
                UpdateInfoProfile(aNewInfoProfile, aOldInfoProfile, aItemFromDb)
            End If
        End Sub

        ''' <summary>
        '''     Add a new link info profile-protocol
        ''' </summary>
        ''' <param name = "aNewInfoProfile">Info profile to save</param>
        ''' <param name = "aParentId">id of Protocol related to this Info profile</param>
        ''' <param name = "aParentVersion">version of Protocol related to this Info Profile</param>
        Private Sub AddInfoProfile(ByVal aNewInfoProfile As ProtocolInfoProfileDTO,
                                   ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            Dim lProtocol As RndvPt = Session.Context.RndvPt.FindFast(Session.Context, aParentId, aParentVersion)

            ' The .Value calls require a non-null parent id, parent version, info profile and
            ' sequence; a null throws InvalidOperationException.
            Dim lItemToAdd As New RndvPtIp With
                    {
                        .PT = aParentId.Value,
                        .VERSION = aParentVersion.Value,
                        .IP = aNewInfoProfile.InfoProfile.Value,
                        .IP_VERSION = aNewInfoProfile.InfoProfileVersion,
                        .FREQ_TP =
                            If(aNewInfoProfile.FrequencyType = FrequencyType.Undefined,
                               lProtocol.FREQ_TP, aNewInfoProfile.FrequencyType),
                        .FREQ_UNIT = If(aNewInfoProfile.FrequencyUnit IsNot Nothing, aNewInfoProfile.FrequencyUnit,
                                        lProtocol.FREQ_UNIT),
                        .FREQ_VAL = aNewInfoProfile.FrequencyValue,
                        .INVERT_FREQ = If(lProtocol.INVERT_FREQ = NullableBool.Undefined, NullableBool.False,
                                          lProtocol.INVERT_FREQ),
                        .LAST_CNT = aNewInfoProfile.LastCount,
                        .LAST_SCHED = aNewInfoProfile.LastScheduled,
                        .LAST_VAL = aNewInfoProfile.LastValue,
                        .SEQ = aNewInfoProfile.Sequence.Value,
                        .HIDDEN = aNewInfoProfile.IsHidden,
                        .IS_PROTECTED = aNewInfoProfile.IsProtected,
                        .INHERIT_AU = lProtocol.INHERIT_AU
                    }

            'When Freq. Tp. is 'Parallel To', Last scheduled mustn't be NULL (Stream issue)

            If lItemToAdd.FREQ_TP = FrequencyType.TimeBased Then
                ' A stored LAST_SCHED is kept; only a missing one is filled with the client time
                ' zone's current time.
                lItemToAdd.LAST_SCHED = If(lItemToAdd.LAST_SCHED.HasValue, lItemToAdd.LAST_SCHED,
                                           TimeZone.ClientTimeZoneNow)
            End If

            lItemToAdd.WHAT = What.Add.ToString()
            Session.Context.RndvPtIp.AddFast(Session.Context, lItemToAdd)

            ' The attributes are only stamped with the protocol id and version here; they are not
            ' written by this method.
            If aNewInfoProfile.Attributes IsNot Nothing AndAlso aNewInfoProfile.Attributes.Any() Then
                For Each lAttribute In aNewInfoProfile.Attributes.ToList
                    lAttribute.ParentId = aParentId
                    lAttribute.ParentVersion = aParentVersion
                Next
            End If
        End Sub

        ''' <summary>
        '''     Update a related Info profile
        ''' </summary>
        ''' <param name = "aNewInfoProfile">Info profile to save</param>
        ''' <param name = "aOldInfoProfile">Old Info profile </param>
        ''' <param name = "aItemFromDb">Info profile from DB </param>
        Private Sub UpdateInfoProfile(ByVal aNewInfoProfile As ProtocolInfoProfileDTO,
                                      ByVal aOldInfoProfile As ProtocolInfoProfileDTO, ByVal aItemFromDb As RndvPtIp)
            Dim lCmp = CompareObjectsUtils.GetObjectComparer(GetType(ProtocolInfoProfileDTO))
            ' The comparison baseline is the paired old DTO when there is one; otherwise it is the
            ' stored row mapped to a DTO.
            Dim lInfoProfileToComparetOldDto = New ProtocolInfoProfileDTO
            If aOldInfoProfile IsNot Nothing Then
                lInfoProfileToComparetOldDto = aOldInfoProfile
            Else
                Map(aItemFromDb, lInfoProfileToComparetOldDto)
            End If

            Dim lCompareresult As ComparisonResult = lCmp.Compare(aNewInfoProfile, lInfoProfileToComparetOldDto)

            If (lCompareresult.Differences.Any()) Then
                Dim lItemWithOnlyUpdatedParameters = New ProtocolInfoProfileDTO
                ' Starting from the stored values means fields outside the differences keep what
                ' the row already holds.
                Map(aItemFromDb, lItemWithOnlyUpdatedParameters)
                SetObjectDifferenceOnly(lCompareresult, lItemWithOnlyUpdatedParameters)
                ' The sequence, frequency value and last count are part of the link's identity and
                ' cannot be updated in place, so a change deletes the stored row and inserts a
                ' rebuilt one.
                If (lItemWithOnlyUpdatedParameters.Sequence.Value <> aItemFromDb.SEQ OrElse
                    lItemWithOnlyUpdatedParameters.FrequencyValue <> aItemFromDb.FREQ_VAL OrElse
                    lItemWithOnlyUpdatedParameters.LastCount <> aItemFromDb.LAST_CNT) Then
                    ' Every stored column except SEQ is copied here, so values the comparison did
                    ' not touch survive the re-creation. The new sequence comes from the mapped
                    ' DTO below.
                    Dim oldItem = New RndvPtIp With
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
                                .PT = aItemFromDb.PT,
                                .VERSION = aItemFromDb.VERSION
                            }
                    ' The action marker is set before removal, so the deleted entity still carries
                    ' it when the context handles the delete.
                    aItemFromDb.WHAT = What.Update.ToString
                    Session.Context.RndvPtIp.RemoveFast(Session.Context, aItemFromDb)
                    'delete the relation because we can not update the sequence
                    Map(lItemWithOnlyUpdatedParameters, oldItem)
                    ' The re-created row has to meet the same Parallel To rule as a newly added
                    ' one.
                    If oldItem.FREQ_TP = FrequencyType.TimeBased Then
                        oldItem.LAST_SCHED = If(oldItem.LAST_SCHED.HasValue, oldItem.LAST_SCHED, TimeZone.ClientTimeZoneNow)
                    End If
                    oldItem.WHAT = What.Update.ToString
                    Session.Context.RndvPtIp.AddFast(Session.Context, oldItem)
                Else
                    'When Freq. Tp. is 'Parallel To', Last scheduled mustn't be NULL (Stream issue)
                    Map(lItemWithOnlyUpdatedParameters, aItemFromDb)
                    If aItemFromDb.FREQ_TP = FrequencyType.TimeBased Then
                        aItemFromDb.LAST_SCHED = If(aItemFromDb.LAST_SCHED.HasValue, aItemFromDb.LAST_SCHED,
                                                    TimeZone.ClientTimeZoneNow)
                    End If
                End If
            End If
            ' This covers any path that left the tracked row modified. A row removed above is in
            ' the Deleted state, so it keeps the marker set before removal.
            If Session.Context.Entry(aItemFromDb).State = EntityState.Modified Then
                aItemFromDb.WHAT = What.Update.ToString()
            End If
        End Sub

        ''' <summary>
        '''     Get a <see cref = "Protocol"></see>
        ''' </summary>
        ''' <param name = "aProtocolId">Protocol id</param>
        ''' <param name = "aProtocolVersion">Protocol version</param>
        Private Function GetProtocol(ByVal aProtocolId As Decimal?, ByVal aProtocolVersion As Decimal?) As RndvPt
            Dim lProtocol As RndvPt = Session.Context.RndvPt.FindFast(Session.Context, aProtocolId, aProtocolVersion)
            ' A missing protocol throws a BusinessException, so callers never receive Nothing.
            If (lProtocol Is Nothing) Then _
                Throw _
                    New BusinessException(String.Format(GetTranslatedException("ProtocolNotFound")))

            Return lProtocol
        End Function


        Private mTimeZone As Timezone.TimeZone

        Private ReadOnly Property TimeZone As Timezone.TimeZone
            Get
                ' One TimeZone helper is built per instance on first use and bound to this
                ' session.
                If mTimeZone Is Nothing Then mTimeZone = New Timezone.TimeZone(Session)
                Return mTimeZone
            End Get
        End Property


#End Region
    End Class

End Namespace
