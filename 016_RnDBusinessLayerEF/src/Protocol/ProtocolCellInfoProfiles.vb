' Keeps the cell info profile rows (RndvPtCellIp) of one protocol version in line with a list of
' DTOs, and reads them back. Update compares a new and an old DTO list; only when they differ does
' Save walk the new list. Save pairs each new item with an old DTO and with the stored entity,
' adds or updates it, and deletes the stored rows of old DTOs left unpaired. Each touched entity
' gets its WHAT flag set to Added, Updated or Deleted. GetFullRelations maps the protocol's stored
' rows to DTOs and fails through GetProtocol when the protocol is missing.
Imports RnD.Common
Imports RnD.Common.Enums
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Protocol
    ''' <summary>
    ''' Business object for one protocol's cell info profiles; all reads and writes go through the
    ''' session context held by the base class.
    ''' </summary>
    Public Class ProtocolCellInfoProfiles
        Inherits BusinessObject
        Implements IProtocolProtocolCellInfoProfiles

        'We use Narrowing Conversion for converting between Integer/floating point/etc
        'because of the huge ammount of Converting it is a must.
        'The programing is strict regarding NARROWING, in this file we allow it

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            ' The session handed to the base supplies Session.Context, which every lookup, add and
            ' remove below uses.
            MyBase.New(aSession)
        End Sub

#Region " Api Methods "

        Friend Sub Update(ByVal aNewProtocolCellInfoProfiles As List(Of ProtocolCellInfoProfileDTO), ByVal aOldProtocolCellInfoProfiles As List(Of ProtocolCellInfoProfileDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

            ' When the comparer reports no differences between the two lists, nothing is looked up
            ' and no WHAT flag is set. Note that Save removes paired items from
            ' aOldProtocolCellInfoProfiles, so the caller's old list is shrunk.
            If CompareObjectsUtils.GetObjectComparer().Compare(aNewProtocolCellInfoProfiles, aOldProtocolCellInfoProfiles).Differences.Any Then
                Save(aNewProtocolCellInfoProfiles, aOldProtocolCellInfoProfiles, aParentId, aParentVersion)
            End If
        End Sub

        ''' <summary>
        ''' Returns an in-memory list wrapped as IQueryable, so any further query runs over the
        ''' mapped DTOs rather than the database.
        ''' </summary>
        Friend Function GetFullRelations(ByVal aProtocolId As Decimal?, ByVal aProtocolVersion As Decimal?) As IQueryable(Of ProtocolCellInfoProfileDTO) Implements IProtocolProtocolCellInfoProfiles.GetFullRelations
            ' Throws a BusinessException before any mapping if the protocol and version are not
            ' found.
            Dim lProtocol As RndvPt = GetProtocol(aProtocolId, aProtocolVersion)
            Dim lProtocolCellInfoProfilesResult As List(Of ProtocolCellInfoProfileDTO) = New List(Of ProtocolCellInfoProfileDTO)()
            Dim lProtocolCellInfoProfileDTO As ProtocolCellInfoProfileDTO
            For Each lProtocolCellInfoProfile In lProtocol.RndvPtCellIp
                lProtocolCellInfoProfileDTO = New ProtocolCellInfoProfileDTO()
                CustomMapper.Map(lProtocolCellInfoProfile, lProtocolCellInfoProfileDTO)
                lProtocolCellInfoProfilesResult.Add(lProtocolCellInfoProfileDTO)
            Next
            Return lProtocolCellInfoProfilesResult.AsQueryable()
        End Function

#End Region

#Region " Helpers "

        ''' <summary>
        ''' Example: new {A seq 1, B seq 2}, old {A seq 1, C seq 3}. A pairs with its old DTO and is
        ''' found in the DB, so it is updated. B has no stored row, so it is added. After the loop,
        ''' old holds only C, which is deleted if still stored.
        ''' </summary>
        Private Overloads Sub Save(ByVal aNewProtocolCellInfoProfiles As IEnumerable(Of ProtocolCellInfoProfileDTO), ByVal aOldProtocolCellInfoProfiles As ICollection(Of ProtocolCellInfoProfileDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            For Each lNewProtocolCellInfoProfile In aNewProtocolCellInfoProfiles
                ' An old DTO pairs only when all seven fields match, including Protocol and
                ' Version taken from the DTOs themselves.
                Dim lOldProtocolCellInfoProfile As ProtocolCellInfoProfileDTO = aOldProtocolCellInfoProfiles.FirstOrDefault(Function(aX) aX.Protocol.Equals(lNewProtocolCellInfoProfile.Protocol) AndAlso
                                                                                                                                          aX.Version.Equals(lNewProtocolCellInfoProfile.Version) AndAlso
                                                                                                                                          aX.ProtocolRow.Equals(lNewProtocolCellInfoProfile.ProtocolRow) AndAlso
                                                                                                                                          aX.ProtocolColumn.Equals(lNewProtocolCellInfoProfile.ProtocolColumn) AndAlso
                                                                                                                                          aX.Sequence.Equals(lNewProtocolCellInfoProfile.Sequence) AndAlso
                                                                                                                                          aX.InfoProfile.Equals(lNewProtocolCellInfoProfile.InfoProfile) AndAlso
                                                                                                                                          aX.InfoProfileVersion.Equals(lNewProtocolCellInfoProfile.InfoProfileVersion))
                ' The stored row is looked up by the parent id and version passed in, not by the
                ' DTO's Protocol and Version, plus the five cell key fields.
                Dim lItemFromDb = Session.Context.RndvPtCellIp.FindFast(Session.Context, aParentId, aParentVersion, lNewProtocolCellInfoProfile.ProtocolRow, lNewProtocolCellInfoProfile.ProtocolColumn, lNewProtocolCellInfoProfile.Sequence, lNewProtocolCellInfoProfile.InfoProfile, lNewProtocolCellInfoProfile.InfoProfileVersion)
                If lOldProtocolCellInfoProfile IsNot Nothing Then
                    ' Taking the paired DTO out of the old list is what keeps it from being
                    ' deleted by the second loop.
                    aOldProtocolCellInfoProfiles.Remove(lOldProtocolCellInfoProfile)
                End If

                ' Whether to add or update is decided by the database lookup, not by whether an
                ' old DTO paired.
                AddOrUpdate(lNewProtocolCellInfoProfile, lOldProtocolCellInfoProfile, lItemFromDb, aParentId, aParentVersion)
            Next

            ' Old DTOs whose row is no longer stored are skipped. Each row still found is flagged
            ' Deleted before it is removed from the set.
            For Each lOldProtocolCellInfoProfile In aOldProtocolCellInfoProfiles.Select(Function(aX) Session.Context.RndvPtCellIp.FindFast(Session.Context, aParentId, aParentVersion, aX.ProtocolRow, aX.ProtocolColumn, aX.Sequence, aX.InfoProfile, aX.InfoProfileVersion)).Where(Function(lItemFromDatabase) lItemFromDatabase IsNot Nothing)
                lOldProtocolCellInfoProfile.WHAT = What.Deleted.ToString()
                Session.Context.RndvPtCellIp.Remove(lOldProtocolCellInfoProfile)
            Next
        End Sub

        Private Overloads Sub AddOrUpdate(ByVal aNewProtocolCellInfoProfile As ProtocolCellInfoProfileDTO, ByVal aOldProtocolCellInfoProfile As ProtocolCellInfoProfileDTO, ByVal aItemFromDb As RndvPtCellIp, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            If aItemFromDb Is Nothing Then
                ' The new row is keyed on the parent id and version arguments, with row, column,
                ' sequence and info profile fields taken from the DTO.
                AddProtocolCellInfoProfile(aNewProtocolCellInfoProfile, aParentId, aParentVersion)
            Else
                UpdateProtocolCellInfoProfile(aNewProtocolCellInfoProfile, aOldProtocolCellInfoProfile, aItemFromDb)
            End If
        End Sub

        Private Overloads Sub AddProtocolCellInfoProfile(ByVal aNewProtocolCellInfoProfile As ProtocolCellInfoProfileDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            Dim lItem = Session.Context.RndvPt.FindFast(Session.Context, aParentId, aParentVersion)
            Dim lProtocolCellInfoProfile = New RndvPtCellIp() With {.PT = aParentId, .VERSION = aParentVersion, .PTROW = aNewProtocolCellInfoProfile.ProtocolRow, .PTCOLUMN = aNewProtocolCellInfoProfile.ProtocolColumn, .SEQ = aNewProtocolCellInfoProfile.Sequence, .IP = aNewProtocolCellInfoProfile.InfoProfile, .IP_VERSION = aNewProtocolCellInfoProfile.InfoProfileVersion}
            lProtocolCellInfoProfile.WHAT = What.Added.ToString()
            Session.Context.RndvPtCellIp.AddFast(Session.Context, lProtocolCellInfoProfile)
        End Sub

        Private Overloads Sub UpdateProtocolCellInfoProfile(ByVal aNewProtocolCellInfoProfile As ProtocolCellInfoProfileDTO, ByVal aOldProtocolCellInfoProfile As ProtocolCellInfoProfileDTO, ByVal aItemFromDb As RndvPtCellIp)
            ' Comparer scoped to the DTO type, used to find which fields changed against the
            ' baseline below.
            Dim lComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ProtocolCellInfoProfileDTO))
            Dim lOldProtocolCellInfoProfile = New ProtocolCellInfoProfileDTO()
            ' The baseline is the paired old DTO when there is one. Otherwise it is the stored
            ' entity mapped to a DTO, so the new values are compared against what is in the
            ' database.
            If aOldProtocolCellInfoProfile IsNot Nothing Then
                lOldProtocolCellInfoProfile = aOldProtocolCellInfoProfile
            Else
                CustomMapper.Map(aItemFromDb, lOldProtocolCellInfoProfile)
            End If

            Dim lResult As ComparisonResult = lComparer.Compare(aNewProtocolCellInfoProfile, lOldProtocolCellInfoProfile)
            If lResult.Differences.Any Then
                Dim lProtocolCellInfoProfileToChange = New ProtocolCellInfoProfileDTO()
                CustomMapper.Map(aItemFromDb, lProtocolCellInfoProfileToChange)
                ' Starts from the stored values and writes onto them the differences found by the
                ' comparison, so only changed fields are replaced.
                lResult.SetObjectDifferenceOnly(lProtocolCellInfoProfileToChange)
                'check if primary key changed -> as we don't have another primary key check only sequeance.
                If lProtocolCellInfoProfileToChange.Sequence.Value <> aItemFromDb.SEQ Then
                    'we have to create new ProtocolCellInfoProfile in DB and delete the old from DB
                    'copy data to new ProtocolCellInfoProfile
                    Dim lSuper = New RndvPtCellIp() With {.PTROW = aItemFromDb.PTROW, .PTCOLUMN = aItemFromDb.PTCOLUMN, .IP = aItemFromDb.IP, .PT = aItemFromDb.PT, .VERSION = aItemFromDb.VERSION, .IP_VERSION = aItemFromDb.IP_VERSION}
                    ' Reached when the merged sequence differs from the stored SEQ. SEQ is one of
                    ' the fields FindFast keys on, so the row is replaced: the stored entity is
                    ' removed, and lSuper, holding the copied key fields plus the merged values
                    ' with the new sequence, is added in its place.
                    aItemFromDb.WHAT = What.Updated.ToString()
                    Session.Context.RndvPtCellIp.RemoveFast(Session.Context, aItemFromDb)
                    CustomMapper.Map(lProtocolCellInfoProfileToChange, lSuper)
                    lSuper.WHAT = What.Updated.ToString()
                    Session.Context.RndvPtCellIp.AddFast(Session.Context, lSuper)
                Else
                    'we don't have primary changes
                    'copy data  
                    CustomMapper.Map(lProtocolCellInfoProfileToChange, aItemFromDb)
                End If
            End If
            ' Set even when the comparison found no differences, and also on an entity that was
            ' removed above.
            aItemFromDb.WHAT = What.Updated.ToString()
        End Sub

#End Region

        Private Function GetProtocol(ByVal aProtocolId As Decimal?, ByVal aProtocolVersion As Decimal?) As RndvPt
            Dim lEntity = Session.Context.RndvPt.FindFast(Session.Context, aProtocolId, aProtocolVersion)
            If lEntity Is Nothing Then
                ' The message comes from the translated "ProtocolNotFound" text, so
                ' GetFullRelations never works on a missing protocol.
                Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("ProtocolNotFound")))
            End If
            Return lEntity
        End Function

    End Class
End Namespace
