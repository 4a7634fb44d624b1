' Reads and writes the links between a condition set and its conditions, stored as RndvCsCn rows
' keyed by set, condition and sequence. GetConditions loads one set's rows, sorts them by sequence
' and maps each to a DTO. Update compares the new list with the old one, and only when they differ
' does Save run. Save walks the new list, inserting a condition where one is missing, matching
' each item to an old DTO and to a database row, and then adding or updating it. Old DTOs left
' unmatched at the end are deleted from the database.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ExtensionMethods

Namespace ConditionSetCondition

Friend Class ConditionSetCondition
    Inherits Base.BusinessObject
    Implements RnD.BusinessLayer.Interfaces.ConditionSetCondition.IConditionSetCondition

    Private mCondition As RnD.BusinessLayer.EF.Condition.Condition = Nothing

    ''' <summary>
    ''' Created on first use so that it shares this object's Session.
    ''' </summary>
    Private ReadOnly Property Condition As RnD.BusinessLayer.EF.Condition.Condition
        Get
            If mCondition Is Nothing Then
                mCondition = New Condition.Condition(Session)
            End If
            Return mCondition
        End Get
    End Property

    Friend Sub New(aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    Friend Function GetConditions(aConditionSet As Decimal) As IQueryable(Of ConditionSetConditionDTO) Implements RnD.BusinessLayer.Interfaces.ConditionSetCondition.IConditionSetCondition.GetConditions
        Dim lResult = New List(Of ConditionSetConditionDTO)
        ' The set filter runs in the database, while the ordering by CNSEQ happens in memory after
        ' ToList.
        For Each lItem In (From lCsCn In Session.Context.RndvCsCn Where lCsCn.CS = aConditionSet).ToList().OrderBy(Function(aX) aX.CNSEQ)
            Dim lCsCnDTO = New ConditionSetConditionDTO
            Common.CustomMapper.Map(lItem, lCsCnDTO)
            lResult.Add(lCsCnDTO)
        Next
        ' The result is an in-memory list wrapped as IQueryable, so further queries on it never
        ' reach the database.
        Return lResult.AsQueryable
    End Function

    Friend Sub Update(aNewConditionSetConditions As List(Of ConditionSetConditionDTO), aOldConditionSetConditions As List(Of ConditionSetConditionDTO), Optional aParentId As Decimal? = Nothing) Implements RnD.BusinessLayer.Interfaces.ConditionSetCondition.IConditionSetCondition.Update
        ' Compares the whole lists; when nothing differs, no database work is done at all.
        Dim lObjectsDifference = Utilities.CompareObjectsUtils.GetObjectComparer().Compare(aNewConditionSetConditions, aOldConditionSetConditions)
        If lObjectsDifference.Differences.Any() Then
            Save(aNewConditionSetConditions, aOldConditionSetConditions, aParentId)
        End If
    End Sub

    Private Sub Save(aNewCsCn As IEnumerable(Of ConditionSetConditionDTO), aOldCsCn As ICollection(Of ConditionSetConditionDTO), _
                     Optional aParentId As Decimal? = Nothing)
        For Each lNewCsCn In aNewCsCn
            Dim lConditionId As Decimal? = Nothing
            ' An item without a condition gets one inserted first, and the new id is written back
            ' onto the DTO so the key lookups below use it.
            If lNewCsCn.Condition Is Nothing Then
                lConditionId = Condition.InsertCondition(lNewCsCn)
            End If
            If lConditionId IsNot Nothing Then lNewCsCn.Condition = lConditionId
            Dim lOldCsCn = aOldCsCn.
                FirstOrDefault(Function(aX) aX.ConditionSet = lNewCsCn.ConditionSet AndAlso aX.Condition = lNewCsCn.Condition AndAlso aX.ConditionSequence = lNewCsCn.ConditionSequence)
            Dim lItemFromDb = Session.Context.RndvCsCn.FindFast(Session.Context, lNewCsCn.ConditionSet, lNewCsCn.Condition, lNewCsCn.ConditionSequence)
            ' The match is removed from aOldCsCn, which is the caller's old list changed in place,
            ' so after this loop only old items absent from the new list remain; the next loop
            ' deletes them.
            If lOldCsCn IsNot Nothing Then
                aOldCsCn.Remove(lOldCsCn)
            End If
            AddOrUpdate(lNewCsCn, lOldCsCn, lItemFromDb)
        Next

        ' Old items whose row is no longer in the database are skipped rather than removed.
        For Each lItem In aOldCsCn.Select(Function(lOldCs) Session.Context.RndvCsCn.FindFast(Session.Context, lOldCs.ConditionSet, lOldCs.Condition, lOldCs.ConditionSequence)).
            Where(Function(lItemFromDatabase) lItemFromDatabase IsNot Nothing)
            Session.Context.RndvCsCn.RemoveFast(Session.Context, lItem)
        Next
    End Sub

    Private Sub AddOrUpdate(aNewCsCn As ConditionSetConditionDTO, aOldCsCn As ConditionSetConditionDTO, aItemFromDb As Global.RnD.Model.EF.RndvCsCn)
        ' Whether the row exists in the database, not whether an old DTO matched, decides between
        ' insert and update.
        If aItemFromDb Is Nothing Then
            AddConditionSetCondition(aNewCsCn)
        Else
            UpdateConditionSetCondition(aNewCsCn, aOldCsCn, aItemFromDb)
        End If
    End Sub

    Private Sub AddConditionSetCondition(aNewCsCn As ConditionSetConditionDTO)
        Dim lItemToAdd = New Global.RnD.Model.EF.RndvCsCn With {
            .CN = aNewCsCn.Condition,
            .CS = aNewCsCn.ConditionSet,
            .CN_SHORT_DESC = aNewCsCn.ConditionShortDescription,
            .CNSEQ = aNewCsCn.ConditionSequence,
            .VALUE = aNewCsCn.Value
            }
        Session.Context.RndvCsCn.AddFast(Session.Context, lItemToAdd)
    End Sub

    Private Sub UpdateConditionSetCondition(aNewCsCn As ConditionSetConditionDTO, aOldCsCn As ConditionSetConditionDTO, aItemFromDb As Global.RnD.Model.EF.RndvCsCn)
        Dim lObjectsComparer = Utilities.CompareObjectsUtils.GetObjectComparer()
        Dim lOldObject = New ConditionSetConditionDTO
        ' Without a matching old DTO, the current database row serves as the baseline for the
        ' comparison.
        If aOldCsCn IsNot Nothing Then
            lOldObject = aOldCsCn
        Else
            Common.CustomMapper.Map(aItemFromDb, lOldObject)
        End If
        Dim lObjectsDifference = lObjectsComparer.Compare(aNewCsCn, lOldObject)
        If lObjectsDifference.Differences.Any() Then
            ' Only the differing fields are copied onto a DTO mapped from the database row, and
            ' that DTO is then mapped back onto the tracked entity.
            Dim lItemToUpdateInDb = New ConditionSetConditionDTO
            Common.CustomMapper.Map(aItemFromDb, lItemToUpdateInDb)
            lObjectsDifference.SetObjectDifferenceOnly(lItemToUpdateInDb)
            Common.CustomMapper.Map(lItemToUpdateInDb, aItemFromDb)
            Session.Context.Entry(aItemFromDb).CurrentValues.SetValues(aItemFromDb)
        End If
    End Sub

End Class

End Namespace
