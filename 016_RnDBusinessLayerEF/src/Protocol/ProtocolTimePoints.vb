' Keeps a protocol's time-point rows in the Entity Framework context in step with a new list of
' time-point DTOs, and reads those rows back as DTOs. Update compares the new and old lists as a
' whole and calls Save only when they differ. Save pairs each new item with an old one, and
' AddOrUpdate then either inserts a row or passes the pair to UpdateTimePoint. Old items that find
' no partner are removed from the context if their row still exists. Each insert or removal stamps
' the row's WHAT field with a What value.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Protocol
    Public Class ProtocolTimePoints
        Inherits BusinessObject
        Implements IProtocolTimePoints

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Try to update object only if it is different
        ''' </summary>
        ''' <param name="aNewTimePoints"></param>
        ''' <param name="aOldTimePoints"></param>
        ''' <param name="aParentId"></param>
        ''' <param name="aParentVersion"></param>
        ''' <remarks></remarks>
        Friend Sub Update(ByVal aNewTimePoints As List(Of ProtocolTimePointDTO),
                          ByVal aOldTimePoints As List(Of ProtocolTimePointDTO),
                          ByVal aParentId As Decimal?,
                          ByVal aParentVersion As Decimal?)
            ' The comparer sees the whole list, so a single changed field in any item triggers a
            ' full Save; equal lists cause no context work at all.
            Dim lObjectComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer()
            Dim lComparisonResult As ComparisonResult = lObjectComparer.Compare(aNewTimePoints, aOldTimePoints)
            If lComparisonResult.Differences.Any() Then
                Save(aNewTimePoints, aOldTimePoints, aParentId, aParentVersion)
            End If
        End Sub

        ''' <summary>
        ''' Loads the parent protocol through GetProtocol, which throws a BusinessException when no
        ''' row matches the id and version, and maps each child row into a new DTO.
        ''' </summary>
        Friend Function GetFullRelations(ByVal aProtocolId As Decimal?, ByVal aProtocolVersion As Decimal?) As IQueryable(Of ProtocolTimePointDTO) Implements IProtocolTimePoints.GetFullRelations
            Dim lProtocol As RndvPt = GetProtocol(aProtocolId, aProtocolVersion)
            Dim lList = New List(Of ProtocolTimePointDTO)()
            For Each lTimePoint In lProtocol.RndvPtTp
                Dim lObj As New ProtocolTimePointDTO
                CustomMapper.Map(lTimePoint, lObj)
                lList.Add(lObj)
            Next

            ' The queryable wraps an in-memory list, so any further LINQ runs in memory and not
            ' against the database.
            Return lList.AsQueryable()
        End Function

        ''' <summary>
        ''' aOldTimePoints is changed in place: each old item that pairs with a new one is removed,
        ''' so the caller's list afterwards holds only the unpaired items.
        ''' </summary>
        Private Sub Save(ByVal aNewTimePoints As IEnumerable(Of ProtocolTimePointDTO),
                         ByVal aOldTimePoints As ICollection(Of ProtocolTimePointDTO),
                         ByVal aParentId As Decimal?,
                         ByVal aParentVersion As Decimal?)
            For Each lNewTimePoint In aNewTimePoints
                ' An old item pairs with a new one when Protocol, Version and TimePoint are all
                ' equal. For example, new (5, 1, 24) pairs with old (5, 1, 24) but not with old
                ' (5, 1, 48).
                Dim lOldTimePoint = aOldTimePoints.FirstOrDefault(Function(aX) aX.Protocol.Equals(lNewTimePoint.Protocol) AndAlso aX.Version.Equals(lNewTimePoint.Version) AndAlso aX.TimePoint.Equals(lNewTimePoint.TimePoint))
                ' The database row is found by parent id, parent version and ProtocolColumn, not
                ' by the pairing key above, so it may exist even when no old DTO paired.
                Dim lItemFromDb = Session.Context.RndvPtTp.FindFast(Session.Context, aParentId, aParentVersion, lNewTimePoint.ProtocolColumn)
                If lOldTimePoint IsNot Nothing Then
                    aOldTimePoints.Remove(lOldTimePoint)
                End If
                AddOrUpdate(lNewTimePoint, lOldTimePoint, lItemFromDb, aParentId, aParentVersion)
            Next

            ' Only the old items still left in the collection reach this loop. Any whose row is no
            ' longer in the context are skipped.
            For Each lItemToRemove In From lOldTimePoint In aOldTimePoints
                                      Select lItemFromDatabase = Session.Context.RndvPtTp.FindFast(Session.Context, aParentId, aParentVersion, lOldTimePoint.ProtocolColumn)
                                      Where lItemFromDatabase IsNot Nothing
                lItemToRemove.WHAT = What.DeletedTAC.ToString
                Session.Context.RndvPtTp.Remove(lItemToRemove)
            Next
        End Sub

        Private Sub AddOrUpdate(ByVal aNewTimePoint As ProtocolTimePointDTO,
                                ByVal aOldTimePoint As ProtocolTimePointDTO,
                                ByVal aItemFromDb As RndvPtTp,
                                ByVal aParentId As Decimal?,
                                ByVal aParentVersion As Decimal?)
            ' With no matching row, the DTO is inserted as a new child of the given parent.
            ' Otherwise it is compared against existing values.
            If aItemFromDb Is Nothing Then
                AddTimePoint(aNewTimePoint, aParentId, aParentVersion)
                Return
            End If

            UpdateTimePoint(aNewTimePoint, aOldTimePoint, aItemFromDb)
        End Sub

        Private Sub AddTimePoint(ByVal aNewTimePoint As ProtocolTimePointDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            Dim lParentItemFromDb = Session.Context.RndvPt.FindFast(Session.Context, aParentId, aParentVersion)
            ' The .Value calls need aParentId, aParentVersion, ProtocolColumn and TimePoint to be
            ' non-null. A null in any of them throws InvalidOperationException here.
            Dim lItemToAdd As RndvPtTp = New RndvPtTp With {.PT = aParentId.Value, .VERSION = aParentVersion.Value, .PTCOLUMN = aNewTimePoint.ProtocolColumn.Value,
                .TP = aNewTimePoint.TimePoint.Value, .TP_UNIT = aNewTimePoint.TimePointUnit, .ALLOW_UPFRONT = aNewTimePoint.AllowUpfront,
                .ALLOW_UPFRONT_UNIT = aNewTimePoint.AllowUpfrontUnit, .ALLOW_OVERDUE = aNewTimePoint.AllowOverdue,
                .ALLOW_OVERDUE_UNIT = aNewTimePoint.AllowOverdueUnit}
            lItemToAdd.WHAT = What.InsertedTAC.ToString
            Session.Context.RndvPtTp.AddFast(Session.Context, lItemToAdd)
        End Sub

        Private Sub UpdateTimePoint(ByVal aNewTimePoint As ProtocolTimePointDTO, ByVal aOldTimePoint As ProtocolTimePointDTO, ByVal aItemFromDb As RndvPtTp)
            Dim lObjectComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ProtocolTimePointDTO))
            Dim lOldValues = New ProtocolTimePointDTO
            ' When no old DTO paired, the baseline for comparison is taken from the current
            ' database row.
            If aOldTimePoint IsNot Nothing Then
                lOldValues = aOldTimePoint
            Else
                CustomMapper.Map(aItemFromDb, lOldValues)
            End If

            ' This comparer is built for the DTO type, unlike the list comparer in Update.
            Dim lComparisonResult As ComparisonResult = lObjectComparer.Compare(aNewTimePoint, lOldValues)

            If lComparisonResult.Differences.Any() Then
                Dim lLatestDataToBeUpdated As New ProtocolTimePointDTO

                ' The differences are applied to a fresh copy of the row, not to the baseline, so
                ' fields that did not differ keep their database values.
                CustomMapper.Map(aItemFromDb, lLatestDataToBeUpdated)
                lComparisonResult.SetObjectDifferenceOnly(lLatestDataToBeUpdated)

                If lLatestDataToBeUpdated.ProtocolColumn.Value <> aItemFromDb.PTCOLUMN Then ''A Detail's primary key is updated; in that case, it must be deleted and re-inserted with the updated values
                    ' This copies every column of the existing row, including PT and VERSION, so
                    ' the re-added entity keeps its parent while the mapped DTO values replace the
                    ' rest.
                    Dim lSplitItem As New RndvPtTp With {.PTCOLUMN = aItemFromDb.PTCOLUMN, .TP = aItemFromDb.TP, .TP_UNIT = aItemFromDb.TP_UNIT, .ALLOW_UPFRONT = aItemFromDb.ALLOW_UPFRONT,
                    .ALLOW_UPFRONT_UNIT = aItemFromDb.ALLOW_UPFRONT_UNIT, .ALLOW_OVERDUE = aItemFromDb.ALLOW_OVERDUE, .ALLOW_OVERDUE_UNIT = aItemFromDb.ALLOW_OVERDUE_UNIT, .PT = aItemFromDb.PT, .VERSION = aItemFromDb.VERSION}
                    aItemFromDb.WHAT = What.DeletedGUI.ToString
                    Session.Context.RndvPtTp.RemoveFast(Session.Context, aItemFromDb)
                    CustomMapper.Map(lLatestDataToBeUpdated, lSplitItem)
                    lSplitItem.WHAT = What.DeletedGUI.ToString
                    Session.Context.RndvPtTp.AddFast(Session.Context, lSplitItem)
                Else
                    CustomMapper.Map(lLatestDataToBeUpdated, aItemFromDb)
                End If
            End If

            If Session.Context.Entry(aItemFromDb).State = System.Data.Entity.EntityState.Modified Then
                aItemFromDb.WHAT = What.DeletedGUI.ToString
            End If

        End Sub

        Private Function GetProtocol(ByVal aProtocolId As Decimal?, ByVal aProtocolVersion As Decimal?) As RndvPt
            Dim lProtocol As RndvPt = Session.Context.RndvPt.FindFast(Session.Context, aProtocolId, aProtocolVersion)
            ' The message is looked up through GetTranslatedException with the key
            ' ProtocolNotFound.
            If lProtocol Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("ProtocolNotFound")))
            End If
            Return lProtocol
        End Function

    End Class
End Namespace
