' Reads and writes the BOM header detail rows of one layout version through the session's Entity
' Framework context. GetBomHeaderLayoutDetails loads the rows for a layout id and version as DTOs,
' ordered by SEQ. Update fixes the sequences of the edited list, compares it with the old list and
' calls Save only when they differ. Save matches each new row to an old one by layout, version and
' sequence and then inserts or updates the database row. It then deletes whatever is left in the
' old list, tagging rows with WHAT codes INS, UPD or DEL. Changes are only tracked on the context;
' nothing here commits them.
Option Strict On
Option Explicit On

Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Utilities

Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity
Imports LorriVio.Logger
Namespace Layout
    Public Class BomHeaderLayoutDetails
        Inherits BusinessObject
        Implements IBomHeaderLayoutDetails

        Friend Sub New(aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function GetBomHeaderLayoutDetails(aId As Decimal, aVersion As Decimal) As List(Of BomHeaderLayoutDetailDTO) Implements IBomHeaderLayoutDetails.GetBomHeaderLayoutDetails
            ' Ordering by SEQ returns rows in the same order that the sequence values express,
            ' which is the order Update later verifies.
            Return (From lLy In Session.Context.RndvLyBomHeaderDetails
                   Where lLy.LY = aId AndAlso lLy.VERSION = aVersion).OrderBy(Function(x) x.SEQ).Select(CustomMapper.RndvLyBomHeaderDetails_Dto).ToList()
        End Function

        Friend Sub Update(aNewBomHeaderLayoutDetails As List(Of BomHeaderLayoutDetailDTO), aOldBomHeaderLayoutDetails As List(Of BomHeaderLayoutDetailDTO), aParentId As Decimal?, aParentVersion As Decimal?, aParentType As LayoutType)
            ' Sequences are settled before the comparison, so the compared and saved values are
            ' the ones the calculator left on the new list.
            SequenceCalculator.VerifyAndUpdateSequences(aNewBomHeaderLayoutDetails.AsEnumerable(), True)
            Dim lComparer = CompareObjectsUtils.GetObjectComparer()
            Dim lComparison As ComparisonResult = lComparer.Compare(aNewBomHeaderLayoutDetails, aOldBomHeaderLayoutDetails)
            ' When the whole lists are equal, for example both empty, the database is not touched
            ' at all.
            If lComparison.Differences.Any() Then
                Save(aNewBomHeaderLayoutDetails, aOldBomHeaderLayoutDetails, aParentId, aParentVersion)
            End If
        End Sub

        Private Sub Save(aNewBomHeaderLayoutDetails As ICollection(Of BomHeaderLayoutDetailDTO), aOldBomHeaderLayoutDetails As ICollection(Of BomHeaderLayoutDetailDTO), aParentId As Decimal?, aParentVersion As Decimal?)

            'insert or update new values
            For Each lNewBomHeaderLayoutDetail In aNewBomHeaderLayoutDetails
                ' Phantom column rows are skipped here and in the deletion loop, so they are never
                ' inserted, updated or deleted.
                If lNewBomHeaderLayoutDetail.ComputedIdSelector = "PHANTOM_COLUMN" Then Continue For

                ' The Sequence comparison is nullable. If either side has no sequence it yields
                ' Nothing, which GetValueOrDefault turns into False, so such rows never match.
                Dim lOldBomHeaderLayoutDetail = aOldBomHeaderLayoutDetails.
                    Where(Function(lyBomHeaderDetail) lyBomHeaderDetail.Layout = lNewBomHeaderLayoutDetail.Layout AndAlso lyBomHeaderDetail.LayoutVersion = lNewBomHeaderLayoutDetail.LayoutVersion AndAlso (lyBomHeaderDetail.Sequence = lNewBomHeaderLayoutDetail.Sequence).GetValueOrDefault()).FirstOrDefault()

                ' Whether the database row exists, looked up by the parent keys and the new
                ' sequence, decides between insert and update. A matched old DTO does not decide
                ' this.
                Dim lBomHeaderLayoutDetailFromDb As RndvLyBomHeaderDetails = Session.Context.RndvLyBomHeaderDetails.FindFast(Session.Context, aParentId, aParentVersion, lNewBomHeaderLayoutDetail.Sequence)
                If lOldBomHeaderLayoutDetail IsNot Nothing Then
                    ' Removing matched entries from the caller's collection leaves only the rows
                    ' the user deleted, which the second loop relies on. The caller's list is
                    ' changed by this.
                    aOldBomHeaderLayoutDetails.Remove(lOldBomHeaderLayoutDetail)
                End If
                ' If the database row exists but no old DTO matched, Nothing is passed as the old
                ' value. The per-item comparison then decides whether the row is overwritten.
                AddOrUpdate(lNewBomHeaderLayoutDetail, lOldBomHeaderLayoutDetail, lBomHeaderLayoutDetailFromDb, aParentId, aParentVersion)
                ' Translations are updated for every non-phantom new row, changed or not.
                MultiLanguage.UpdateTranslations(lNewBomHeaderLayoutDetail)
            Next

            'remove values that were deleted by user

            For Each lOldBomHeaderLayoutDetail In aOldBomHeaderLayoutDetails
                If lOldBomHeaderLayoutDetail.ComputedIdSelector = "PHANTOM_COLUMN" Then Continue For
                ' Deletion uses the old DTO's own layout and version keys. A row already missing
                ' from the database is silently skipped.
                Dim lBomHeaderLayoutDetailFromDb As RndvLyBomHeaderDetails = Session.Context.RndvLyBomHeaderDetails.FindFast(Session.Context, lOldBomHeaderLayoutDetail.Layout, lOldBomHeaderLayoutDetail.LayoutVersion, lOldBomHeaderLayoutDetail.Sequence)
                If lBomHeaderLayoutDetailFromDb IsNot Nothing Then
                    Session.Context.RndvLyBomHeaderDetails.Remove(lBomHeaderLayoutDetailFromDb)
                    ' The code is set after Remove, on the entity the context now tracks as
                    ' deleted.
                    lBomHeaderLayoutDetailFromDb.WHAT = What.DEL.ToString()
                End If


            Next
        End Sub

        Private Sub AddOrUpdate(aNewBomHeaderLayoutDetail As BomHeaderLayoutDetailDTO, aOldBomHeaderLayoutDetail As BomHeaderLayoutDetailDTO, aItemFromDb As RndvLyBomHeaderDetails, aParentId As Decimal?, aParentVersion As Decimal?)
            If aItemFromDb Is Nothing Then
                AddBomHeaderLayoutDetail(aNewBomHeaderLayoutDetail, aParentId, aParentVersion)
            Else
                UpdateBomHeaderLayoutDetail(aNewBomHeaderLayoutDetail, aOldBomHeaderLayoutDetail, aItemFromDb)
            End If

        End Sub

        Private Sub AddBomHeaderLayoutDetail(aBomHeaderLayoutDetail As BomHeaderLayoutDetailDTO, aParentId As Decimal?, aParentVersion As Decimal?)
            Dim lItem As New RndvLyBomHeaderDetails()
            CustomMapper.Map(aBomHeaderLayoutDetail, lItem)
            ' The ids are assigned after mapping, so they override any values the mapper copied. A
            ' parent id or version of Nothing makes .Value throw, so both must have values
            ' whenever a row is added.
            lItem.LY = aParentId.Value
            lItem.VERSION = aParentVersion.Value
            lItem.WHAT = What.INS.ToString()
            Session.Context.RndvLyBomHeaderDetails.AddFast(Session.Context, lItem)
        End Sub

        Private Sub UpdateBomHeaderLayoutDetail(aNewBomHeaderLayoutDetail As BomHeaderLayoutDetailDTO, aOldBomHeaderLayoutDetail As BomHeaderLayoutDetailDTO, aItemFromDb As RndvLyBomHeaderDetails)
            Dim lComparison As ComparisonResult = CompareObjectsUtils.GetObjectComparer(GetType(BomHeaderLayoutDetailDTO)).Compare(aNewBomHeaderLayoutDetail, aOldBomHeaderLayoutDetail)
            ' Rows equal to their old DTO keep their entity untouched and get no UPD code.
            If lComparison.Differences.Any() Then
                CustomMapper.Map(aNewBomHeaderLayoutDetail, aItemFromDb)
                aItemFromDb.WHAT = What.UPD.ToString()
            End If
        End Sub
    End Class


End Namespace
