' Synchronises a protocol's condition-set-condition rows (RndvPtCsCn) with an incoming list of
' DTOs, and reads those rows back as DTOs. Update compares the new and old lists as a whole and
' calls Save only when they differ. Save pairs each new entry with an old one and looks up the
' matching database row. It then sends each entry to AddOrUpdate, which inserts the row or merges
' the changes into it, and finally removes the database rows of old entries left unpaired. Every
' staged change records Add, Change or Delete in the entity's WHAT field. GetFullRelations loads
' the protocol through GetProtocol, which throws when the protocol does not exist.
Imports System.Data.Entity
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces

Namespace Protocol


Public Class ProtocolConditionSetCondition
    Inherits BusinessObject
    Implements IProtocolConditionSetCondition

#Region "Constructor"

    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)

    End Sub

#End Region

#Region "Insert, Update Method"

    Friend Sub Update(aNewConditionSetConditions As List(Of ProtocolConditionSetConditionDTO), aOldConditionSetConditions As List(Of ProtocolConditionSetConditionDTO), aParentId As Decimal?, aParentVersion As Decimal?)

        ' The whole new and old lists are compared, so any difference anywhere triggers a full
        ' pass over every entry; identical lists leave the context untouched.
        Dim lObjectComparer = RnD.BusinessLayer.EF.Utilities.CompareObjectsUtils.GetObjectComparer()
        Dim lComparison As ComparisonResult = lObjectComparer.Compare(aNewConditionSetConditions, aOldConditionSetConditions)


        If lComparison.Differences.Any Then
            ' Save removes matched entries from the old list passed in here, so the caller's old
            ' list is modified by this call.
            Save(aNewConditionSetConditions, aOldConditionSetConditions, aParentId, aParentVersion)

        Else
            Exit Sub
        End If


    End Sub

#End Region

#Region "GetFullRelations"

    Friend Function GetFullRelations(aProtocolId As Decimal?, aProtocolVersion As Decimal?) As IQueryable(Of ProtocolConditionSetConditionDTO) Implements IProtocolConditionSetCondition.GetFullRelations

        Dim lItem = GetProtocol(aProtocolId, aProtocolVersion)
        Dim lResult As New List(Of ProtocolConditionSetConditionDTO)

        ' Each child row of the loaded protocol is copied into a fresh DTO. The result is an
        ' in-memory list exposed as IQueryable, so further query operators run in memory rather
        ' than against the database.
        For Each x In lItem.RndvPtCsCn
            Dim lConditionSetCondition As New ProtocolConditionSetConditionDTO
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(x, lConditionSetCondition)
            lResult.Add(lConditionSetCondition)

        Next
        Return lResult.AsQueryable
    End Function

#End Region

#Region "Insert Or Update"

    Private Sub Save(aNewConditionSetConditions As IEnumerable(Of ProtocolConditionSetConditionDTO),
                     aOldConditionSetConditions As ICollection(Of ProtocolConditionSetConditionDTO),
                     aParentId As Decimal?,
                     aParentVersion As Decimal?)

        'Add or update
        For Each lNewConditionSetCondition In aNewConditionSetConditions

            ' Old entries are matched on protocol, version, row, condition set and condition. The
            ' database lookup below uses the matched old entry's condition sequence when there is one.
            Dim lOldConditionSetConditions = aOldConditionSetConditions.FirstOrDefault(Function(aX) aX.Protocol.Equals(lNewConditionSetCondition.Protocol) AndAlso
                                                                                           aX.Version.Equals(lNewConditionSetCondition.Version) AndAlso
                                                                                           aX.ProtocolRow.Equals(lNewConditionSetCondition.ProtocolRow) AndAlso
                                                                                           aX.ConditionSet.Equals(lNewConditionSetCondition.ConditionSet) AndAlso
                                                                                           aX.Condition.Equals(lNewConditionSetCondition.Condition))
            ' When an old entry matched, its ConditionSequence is part of the lookup key instead
            ' of the new one. A sequence change therefore still finds the existing row. For
            ' example, old sequence 1 and new sequence 2 locate the row with CNSEQ 1, which
            ' UpdateConditionSetCondition then replaces.
            Dim lItemFromDatabase = Session.Context.RndvPtCsCn.FindFast(Session.Context, aParentId, aParentVersion, lNewConditionSetCondition.ProtocolRow, lNewConditionSetCondition.ConditionSet, lNewConditionSetCondition.Condition, If(lOldConditionSetConditions IsNot Nothing, lOldConditionSetConditions.ConditionSequence, lNewConditionSetCondition.ConditionSequence))


            ' Removing the paired old entry means that, after this loop, the old list holds only
            ' entries with no counterpart in the new list. Those are the ones the delete loop
            ' below removes.
            If lOldConditionSetConditions IsNot Nothing Then
                aOldConditionSetConditions.Remove(lOldConditionSetConditions)
            End If
            AddOrUpdate(lNewConditionSetCondition, lOldConditionSetConditions, lItemFromDatabase, aParentId, aParentVersion)
        Next

        'Delete
        For Each lItemFromDatabase In aOldConditionSetConditions.Select(Function(lOldConditionSetCondition) Session.Context.RndvPtCsCn.FindFast(Session.Context, aParentId, aParentVersion, lOldConditionSetCondition.ProtocolRow, lOldConditionSetCondition.ConditionSet, lOldConditionSetCondition.Condition, lOldConditionSetCondition.ConditionSequence)).Where(Function(aX) aX IsNot Nothing)
            ' WHAT is set to Delete before the entity is removed, so the row carries the operation
            ' type when it is deleted.
            lItemFromDatabase.WHAT = RnD.Common.Enums.What.Delete.ToString
            Session.Context.RndvPtCsCn.Remove(lItemFromDatabase)
        Next

    End Sub

    Private Sub AddOrUpdate(aNewConditionSetCondition As ProtocolConditionSetConditionDTO,
                            aOldConditionSetCondition As ProtocolConditionSetConditionDTO,
                            aItemFromDb As RndvPtCsCn,
                            aParentId As Decimal?,
                            aParentVersion As Decimal?)

        ' A missing database row leads to an insert even when an old DTO matched, so the database
        ' row, not the old list, decides between insert and update.
        If aItemFromDb Is Nothing Then
            AddConditionSetCondition(aNewConditionSetCondition, aParentId, aParentVersion)
        Else
            UpdateConditionSetCondition(aNewConditionSetCondition, aOldConditionSetCondition, aItemFromDb)
        End If
    End Sub


    Private Sub AddConditionSetCondition(aNewConditionSetCondition As ProtocolConditionSetConditionDTO, aParentId As Decimal?, aParentVersion As Decimal?)

        Dim lParentFromDb = Session.Context.RndvPt.FindFast(Session.Context, aParentId, aParentVersion)

        ' Every key part is read with .Value, so a null parent id, version, row, condition set,
        ' condition or sequence throws here instead of inserting a partial row.
        Dim lConditionSet = New RndvPtCsCn With {
                .PT = aParentId.Value,
                .VERSION = aParentVersion.Value,
                .PTROW = aNewConditionSetCondition.ProtocolRow.Value,
                .CS = aNewConditionSetCondition.ConditionSet.Value,
                .CN = aNewConditionSetCondition.Condition.Value,
                .CNSEQ = aNewConditionSetCondition.ConditionSequence.Value,
                .VALUE = aNewConditionSetCondition.Value}
        lConditionSet.WHAT = RnD.Common.Enums.What.Add.ToString
        Session.Context.RndvPtCsCn.AddFast(Session.Context, lConditionSet)
    End Sub

    Private Sub UpdateConditionSetCondition(aNewConditionSetCondition As ProtocolConditionSetConditionDTO, aOldConditionSetCondition As ProtocolConditionSetConditionDTO, aItemFromDb As RndvPtCsCn)

        ' 1.Compare the incoming item with the broadcast item, because the incoming item does not have all properties valued
        Dim lProtocolConditionSetCondition As ProtocolConditionSetConditionDTO = New ProtocolConditionSetConditionDTO

        ' The baseline for the comparison is the old DTO when one matched; otherwise it is the
        ' current database row mapped into a DTO.
        If aOldConditionSetCondition IsNot Nothing Then
            lProtocolConditionSetCondition = aOldConditionSetCondition
        Else
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(aItemFromDb, lProtocolConditionSetCondition)
        End If

        ' The comparer is built for the DTO type, so only the differences between the two single
        ' DTOs are collected.
        Dim lComparer = RnD.BusinessLayer.EF.Utilities.CompareObjectsUtils.GetObjectComparer(GetType(ProtocolConditionSetConditionDTO))
        'Gets the objects whose values are changed
        Dim lComparison As ComparisonResult = lComparer.Compare(aNewConditionSetCondition, lProtocolConditionSetCondition)

        If lComparison.Differences.Any Then
            'Creates a new object for incoming values
            Dim lProtocolConditionSetConditionInsertObject As ProtocolConditionSetConditionDTO = New ProtocolConditionSetConditionDTO

            ' 2.Load all properties of object from database to incoming object
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(aItemFromDb, lProtocolConditionSetConditionInsertObject)

            ' 3.Updates the incoming object with the changed values of broadcast object
            ' The incoming object now contains the changed values and the values in its own
            lComparison.SetObjectDifferenceOnly(lProtocolConditionSetConditionInsertObject)

            ' The merged sequence is compared with the stored CNSEQ, which is part of the lookup
            ' key. A changed key cannot be edited in place, so the old row is removed and a new
            ' one added. For example, stored 1 and merged 3 remove the CNSEQ 1 row and add a copy
            ' with CNSEQ 3.
            If lProtocolConditionSetConditionInsertObject.ConditionSequence.Value <> aItemFromDb.CNSEQ Then

                'if CNSEQ changed create new
                Dim lProtocolConditionSetConditionNewRecord = New RndvPtCsCn With {
                    .PTROW = aItemFromDb.PTROW,
                    .CS = aItemFromDb.CS,
                    .CN = aItemFromDb.CN,
                    .PT = aItemFromDb.PT,
                    .VERSION = aItemFromDb.VERSION,
                    .VALUE = aItemFromDb.VALUE
                    }
                aItemFromDb.WHAT = RnD.Common.Enums.What.Change.ToString
                Session.Context.RndvPtCsCn.RemoveFast(Session.Context, aItemFromDb)

                ' The new record starts with the old row's key and value. The merged DTO is then
                ' mapped over it, which brings in the new CNSEQ and any other changed values.
                RnD.BusinessLayer.EF.Common.CustomMapper.Map(lProtocolConditionSetConditionInsertObject, lProtocolConditionSetConditionNewRecord)

                lProtocolConditionSetConditionNewRecord.WHAT = RnD.Common.Enums.What.Change.ToString
                Session.Context.RndvPtCsCn.AddFast(Session.Context, lProtocolConditionSetConditionNewRecord)
            Else
                ' Same sequence, so the merged values are written straight onto the tracked
                ' entity.
                RnD.BusinessLayer.EF.Common.CustomMapper.Map(lProtocolConditionSetConditionInsertObject, aItemFromDb)

            End If

        End If

        ' WHAT becomes Change only when the context reports the entity as Modified. A row whose
        ' values did not actually change keeps its previous WHAT.
        If Session.Context.Entry(aItemFromDb).State = EntityState.Modified Then
            aItemFromDb.WHAT = RnD.Common.Enums.What.Change.ToString
        End If

    End Sub

    Private Function GetProtocol(aProtocolId As Decimal?, aProtocolVersion As Decimal?) As RndvPt
        Dim lItemFromDatabase = Session.Context.RndvPt.FindFast(Session.Context, aProtocolId, aProtocolVersion)
        If lItemFromDatabase Is Nothing Then
            ' A missing protocol is reported as a BusinessException carrying the translated
            ' "ProtocolNotFound" message instead of returning Nothing.
            Throw New BusinessException(String.Format(GetTranslatedException("ProtocolNotFound")))
        End If
        Return lItemFromDatabase
    End Function


#End Region

End Class

End Namespace
