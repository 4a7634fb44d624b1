' Loads and saves the sample-type entries attached to a protocol's cells, converting between
' RndvPtCellSt entities in the session's context and ProtocolCellSampleTypeFullDTO objects.
' Reading goes through GetFullRelations, which maps each entity of one protocol and fails if an
' entry's sample type cannot be reached. Writing starts at Update, which calls Save only when the
' new and old lists differ. Save pairs each new entry with a matching old entry and an existing
' row, lets AddOrUpdate create or update it, then deletes the rows of old entries left unpaired.
' Each change stamps the entity's WHAT field with a What value before the entity is added,
' modified or removed in Session.Context.
Imports System.Data.Entity
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Protocol

  Public Class ProtocolCellSampleTypes
    Inherits BusinessObject
    Implements IProtocolProtocolCellSampleTypes

    ''' <summary>
    ''' Only code in the same assembly can construct this; the session supplies the context used by
    ''' every method below.
    ''' </summary>
    Friend Sub New(aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

    Friend Sub Update(aNewProtocolCellSampleTypes As List(Of ProtocolCellSampleTypeFullDTO), aOldProtocolCellSampleTypes As List(Of ProtocolCellSampleTypeFullDTO), aParentId As Decimal?, aParentVersion As Decimal?)
      ' A whole-list comparison; if both lists compare equal, nothing in the context is touched.
      If CompareObjectsUtils.GetObjectComparer().Compare(aNewProtocolCellSampleTypes, aOldProtocolCellSampleTypes).Differences.Any() Then
        Save(aNewProtocolCellSampleTypes, aOldProtocolCellSampleTypes, aParentId, aParentVersion)
      End If
    End Sub

    Friend Function GetFullRelations(aProtocolId As Decimal?, aProtocolVersion As Decimal?) As IQueryable(Of ProtocolCellSampleTypeFullDTO) Implements IProtocolProtocolCellSampleTypes.GetFullRelations
      Dim lProtocol As RndvPt = GetProtocol(aProtocolId, aProtocolVersion)
      Dim lProtocolCellSampleTypes As New List(Of ProtocolCellSampleTypeFullDTO)
      ' Reads the protocol's navigation collection, so the rows come from the loaded entity rather
      ' than from a separate query.
      For Each lRndvPtCellSt As RndvPtCellSt In lProtocol.RndvPtCellSt
        Dim lProtocolCellSampleType As New ProtocolCellSampleTypeFullDTO
        CustomMapper.Map(lRndvPtCellSt, lProtocolCellSampleType)
        Dim lNavigableRndvPtCellSt As New NavigableRndvPtCellSt(Session, lRndvPtCellSt, True)

        ' The navigable wrapper is built only for this check, and its result is not mapped into
        ' the DTO.
        If lNavigableRndvPtCellSt.RndvSt Is Nothing Then
          Throw New InconsistencyException(String.Format(GetTranslatedException("SampleTypeNotFound")))
        End If

        lProtocolCellSampleTypes.Add(lProtocolCellSampleType)
      Next
      ' The list is already in memory, so query operators applied by callers run over objects, not
      ' the database.
      Return lProtocolCellSampleTypes.AsQueryable
    End Function

    Private Sub Save(aNewProtocolCellSampleTypes As IEnumerable(Of ProtocolCellSampleTypeFullDTO), aOldProtocolCellSampleTypes As ICollection(Of ProtocolCellSampleTypeFullDTO), aParentId As Decimal?, aParentVersion As Decimal?)
      For Each lNewProtocolCellSampleType As ProtocolCellSampleTypeFullDTO In aNewProtocolCellSampleTypes
        ' Pairing needs all seven key values equal, so an entry whose row, column, sequence or
        ' sample type changed finds no old partner.
        Dim lOldProtocolCellSampleType = aOldProtocolCellSampleTypes.FirstOrDefault(Function(aX) aX.Protocol.Equals(lNewProtocolCellSampleType.Protocol) AndAlso aX.Version.Equals(lNewProtocolCellSampleType.Version) AndAlso aX.ProtocolRow.Equals(lNewProtocolCellSampleType.ProtocolRow) AndAlso aX.ProtocolColumn.Equals(lNewProtocolCellSampleType.ProtocolColumn) AndAlso aX.Sequence.Equals(lNewProtocolCellSampleType.Sequence) AndAlso aX.SampleType.Equals(lNewProtocolCellSampleType.SampleType) AndAlso aX.SampleTypeVersion.Equals(lNewProtocolCellSampleType.SampleTypeVersion))
        ' The row is looked up under the parent id and version passed in, not the DTO's own
        ' Protocol and Version.
        Dim lOldItem = Session.Context.RndvPtCellSt.FindFast(Session.Context, aParentId, aParentVersion, lNewProtocolCellSampleType.ProtocolRow, lNewProtocolCellSampleType.ProtocolColumn, lNewProtocolCellSampleType.Sequence, lNewProtocolCellSampleType.SampleType, lNewProtocolCellSampleType.SampleTypeVersion)
        If lOldProtocolCellSampleType IsNot Nothing Then
          ' This changes the caller's list: anything still in it after the loop counts as deleted.
          ' A second new entry with the same key finds no old partner, but still finds the row and
          ' goes down the update path.
          aOldProtocolCellSampleTypes.Remove(lOldProtocolCellSampleType)
        End If
        AddOrUpdate(lNewProtocolCellSampleType, lOldProtocolCellSampleType, lOldItem, aParentId, aParentVersion)
      Next
      ' Old entries with no row in the context yield Nothing and are skipped.
      For Each lItemFromDatabase In aOldProtocolCellSampleTypes.Select(Function(lOldProtocolCellSampleType) Session.Context.RndvPtCellSt.FindFast(Session.Context, aParentId, aParentVersion, lOldProtocolCellSampleType.ProtocolRow, lOldProtocolCellSampleType.ProtocolColumn, lOldProtocolCellSampleType.Sequence, lOldProtocolCellSampleType.SampleType, lOldProtocolCellSampleType.SampleTypeVersion)).Where(Function(aX) aX IsNot Nothing)
        ' WHAT is set before removal so the deleted entity carries the delete flag.
        lItemFromDatabase.WHAT = What.DoneRelationDelete.ToString
        Session.Context.RndvPtCellSt.Remove(lItemFromDatabase)
      Next
    End Sub

    Private Sub AddOrUpdate(aNewProtocolCellSampleType As ProtocolCellSampleTypeFullDTO, aOldProtocolCellSampleType As ProtocolCellSampleTypeFullDTO, aItemFromDb As RndvPtCellSt, aParentId As Decimal?, aParentVersion As Decimal?)
      ' The choice rests on whether a row exists, not on whether an old DTO was paired.
      If aItemFromDb Is Nothing Then
        AddProtocolCellSampleType(aNewProtocolCellSampleType, aParentId, aParentVersion)
      Else
        UpdateProtocolCellSampleType(aNewProtocolCellSampleType, aOldProtocolCellSampleType, aItemFromDb)
      End If
    End Sub

    Private Sub AddProtocolCellSampleType(aNewProtocolCellSampleType As ProtocolCellSampleTypeFullDTO, aParentId As Decimal?, aParentVersion As Decimal?)
      Dim lConnectedProtocol = Session.Context.RndvPt.FindFast(Session.Context, aParentId, aParentVersion)
      ' Each key value is read with .Value, so a missing parent id, version, row, column, sequence
      ' or sample type throws InvalidOperationException.
      Dim lItem As New RndvPtCellSt With {.PT = aParentId.Value, .VERSION = aParentVersion.Value, .PTROW = aNewProtocolCellSampleType.ProtocolRow.Value, .PTCOLUMN = aNewProtocolCellSampleType.ProtocolColumn.Value, .SEQ = aNewProtocolCellSampleType.Sequence.Value, .ST = aNewProtocolCellSampleType.SampleType.Value, .ST_VERSION = aNewProtocolCellSampleType.SampleTypeVersion.Value, .NR_PLANNED_SC = aNewProtocolCellSampleType.NumberOfPlannedSamples, .SC_LC = aNewProtocolCellSampleType.SampleLifeCycle, .SC_LC_VERSION = aNewProtocolCellSampleType.SampleLifeCycleVersion, .SC_UC = aNewProtocolCellSampleType.SampleCodeMask, .ADD_STPP = aNewProtocolCellSampleType.AddStPp, .ADD_STIP = aNewProtocolCellSampleType.AddStIp, .NR_SC_MAX = aNewProtocolCellSampleType.MaximumNumberOfSamples}
      lItem.WHAT = What.DoneRelationCreate.ToString
      Session.Context.RndvPtCellSt.AddFast(Session.Context, lItem)
    End Sub

    Private Sub UpdateProtocolCellSampleType(aNewProtocolCellSampleType As ProtocolCellSampleTypeFullDTO, aOldProtocolCellSampleType As ProtocolCellSampleTypeFullDTO, aItemFromDb As RndvPtCellSt)
      Dim lObjectComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ProtocolCellSampleTypeFullDTO))
      Dim lOldProtocolCellSampleType As New ProtocolCellSampleTypeFullDTO
      ' The baseline is the paired old DTO if there is one; otherwise it is built from the stored
      ' row.
      If aOldProtocolCellSampleType IsNot Nothing Then
        lOldProtocolCellSampleType = aOldProtocolCellSampleType
      Else
        CustomMapper.Map(aItemFromDb, lOldProtocolCellSampleType)
      End If
      Dim lObjectscomparison As ComparisonResult = lObjectComparer.Compare(aNewProtocolCellSampleType, lOldProtocolCellSampleType)
      If lObjectscomparison.Differences.Any() Then
        Dim lDifferences As New ProtocolCellSampleTypeFullDTO
        ' Starts from the stored values so that only fields the comparison found different get
        ' overwritten.
        CustomMapper.Map(aItemFromDb, lDifferences)
        lObjectscomparison.SetObjectDifferenceOnly(lDifferences)
        ' Sequence is one of the values rows are found by, so a changed sequence is handled as a
        ' delete plus a create rather than an in-place edit.
        If lDifferences.Sequence.Value <> aItemFromDb.SEQ Then
          ' SEQ is left out here and is filled in by the map below from lDifferences.
          Dim oldItem As New RndvPtCellSt() With {
            .PT = aItemFromDb.PT,
            .VERSION = aItemFromDb.VERSION,
            .PTROW = aItemFromDb.PTROW,
            .PTCOLUMN = aItemFromDb.PTCOLUMN,
            .ST = aItemFromDb.ST,
            .ST_VERSION = aItemFromDb.ST_VERSION,
            .NR_PLANNED_SC = aItemFromDb.NR_PLANNED_SC,
            .SC_LC = aItemFromDb.SC_LC,
            .SC_LC_VERSION = aItemFromDb.SC_LC_VERSION,
            .SC_UC = aItemFromDb.SC_UC,
            .ADD_STPP = aItemFromDb.ADD_STPP,
            .ADD_STIP = aItemFromDb.ADD_STIP,
            .NR_SC_MAX = aItemFromDb.NR_SC_MAX,
            .INHERIT_AU = aItemFromDb.INHERIT_AU
          }
          ' Both the removed row and its replacement carry DoneRelationDeleteCreate.
          aItemFromDb.WHAT = What.DoneRelationDeleteCreate.ToString
          Session.Context.RndvPtCellSt.RemoveFast(Session.Context, aItemFromDb)

          CustomMapper.Map(lDifferences, oldItem)
          oldItem.WHAT = What.DoneRelationDeleteCreate.ToString
          Session.Context.RndvPtCellSt.AddFast(Session.Context, oldItem)
        Else
          ' With the sequence unchanged, the differences are written onto the tracked entity
          ' itself.
          CustomMapper.Map(lDifferences, aItemFromDb)
        End If
      End If

      ' After an in-place change the entity is tracked as Modified, so it is also flagged
      ' DoneRelationDeleteCreate.
      If Session.Context.Entry(aItemFromDb).State = EntityState.Modified Then
        aItemFromDb.WHAT = What.DoneRelationDeleteCreate.ToString
      End If
    End Sub

    ''' <summary>
    ''' Used by GetFullRelations. A missing protocol raises a BusinessException, while a missing
    ''' sample type there raises an InconsistencyException.
    ''' </summary>
    Private Function GetProtocol(aProtocolId As Decimal?, aProtocolVersion As Decimal?) As RndvPt
      Dim lProtocol = Session.Context.RndvPt.FindFast(Session.Context, aProtocolId, aProtocolVersion)
      If lProtocol Is Nothing Then
        Throw New BusinessException(String.Format(GetTranslatedException("ProtocolNotFound")))
      End If
      Return lProtocol
    End Function
  End Class
End Namespace
