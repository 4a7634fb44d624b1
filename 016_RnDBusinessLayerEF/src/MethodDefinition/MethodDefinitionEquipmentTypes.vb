' Keeps the links between one method definition version and its equipment types in line with an
' edited list. GetHeaders reads the RndvMtEqTp link rows for a method id and version, joins each
' to its RndvEqTp entry and returns them as DTOs ordered by sequence. Update compares the edited
' list with the previously read one. Only when they differ does Save pair items by sequence and
' equipment type: paired or new items go through AddOrUpdate, and unpaired old items are removed.
' Every touched row is stamped with a WHAT marker, and all changes go through the shared session
' context.
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Patterns.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces

Namespace MethodDefinition
    Public Class MethodDefinitionEquipmentTypes
        Inherits BusinessObject

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Issues one query for the link rows and then one lookup per row for its equipment type;
        ''' the result is an in-memory list exposed as IQueryable, so any further filtering runs in
        ''' memory.
        ''' </summary>
        Friend Function GetHeaders(aMethodDefinitionId As Decimal, aMethodDefinitionVersion As Decimal) As IEnumerable(Of EquipmentTypeLinkDTO)

            Dim lEquipmentTypes = New List(Of EquipmentTypeLinkDTO)

            Dim lMtEqTps = Me.Session.Context.RndvMtEqTp.Where(Function(lMtEqTp) lMtEqTp.MT = aMethodDefinitionId AndAlso lMtEqTp.VERSION = aMethodDefinitionVersion).ToList()

            For Each lMtEqTp In lMtEqTps

                Dim lHeader = New EquipmentTypeLinkDTO()

                ' Each link row is expected to have a matching RndvEqTp entry, since its
                ' description fields are read without a check.
                Dim lEquipmentType = Me.Session.Context.RndvEqTp.FirstOrDefault(Function(lEqType) lEqType.EQ_TP = lMtEqTp.EQ_TP)

                'Link (RndvMtEqTp)

                lHeader.ParentId = aMethodDefinitionId
                lHeader.ParentVersion = aMethodDefinitionVersion

                'EquipmentType (RndvEqTp) 

                lHeader.Description = lEquipmentType.DESCRIPTION
                lHeader.ShortDescription = lEquipmentType.SHORT_DESC
                lHeader.Sequence = lMtEqTp.SEQ
                lHeader.EQ_TP = lMtEqTp.EQ_TP

                lEquipmentTypes.Add(lHeader)

            Next

            ' Links stored with sequences 3, 1, 2 are returned as 1, 2, 3.
            Return lEquipmentTypes.OrderBy(Function(aX) aX.Sequence).AsQueryable()

        End Function

        ''' <summary>
        ''' aOldEquipmentTypes should be the list read before editing, and nothing is written when
        ''' the comparer finds no differences. Save removes paired items from that list, so the
        ''' caller's list is altered.
        ''' </summary>
        Public Sub Update(aNewEquipmentTypes As List(Of EquipmentTypeLinkDTO), aOldEquipmentTypes As List(Of EquipmentTypeLinkDTO), aParentId As Decimal?, aParentVersion As Decimal?)

            Dim lCompareLogic = Utilities.CompareObjectsUtils.GetObjectComparer()
            Dim lComparison = lCompareLogic.Compare(aNewEquipmentTypes, aOldEquipmentTypes)

            If lComparison.Differences.Any() Then Save(aNewEquipmentTypes, aOldEquipmentTypes, aParentId, aParentVersion)

        End Sub

        ''' <summary>
        ''' An item counts as paired only when both Sequence and EQ_TP match. Changing the equipment
        ''' type at sequence 2 leaves the old item unpaired, so the new one is added and the old
        ''' link at sequence 2 is removed.
        ''' </summary>
        Private Sub Save(aNewEquipmentTypes As List(Of EquipmentTypeLinkDTO), aOldEquipmentTypes As List(Of EquipmentTypeLinkDTO), aParentID As Decimal?, aParentVersion As Decimal?)

            For Each lNewEquipmentType In aNewEquipmentTypes
                'Link
                Dim lOldEquipmentType = aOldEquipmentTypes.FirstOrDefault(Function(x) x.Sequence.Equals(lNewEquipmentType.Sequence) AndAlso x.EQ_TP.Equals(lNewEquipmentType.EQ_TP))

                ' The stored row is looked up with the same key used for pairing, so it exists for
                ' an item that was read earlier and is still linked.
                Dim lItemFromDb = Me.Session.Context.RndvMtEqTp.FirstOrDefault(Function(lMtEqTp) lMtEqTp.MT = aParentID AndAlso lMtEqTp.VERSION = aParentVersion _
                                                                                AndAlso lMtEqTp.SEQ = lNewEquipmentType.Sequence AndAlso lMtEqTp.EQ_TP = lNewEquipmentType.EQ_TP)

                ' Dropping paired items leaves exactly the old links with no counterpart in the
                ' new list, which the step after the loop deletes.
                If (lOldEquipmentType IsNot Nothing) Then aOldEquipmentTypes.Remove(lOldEquipmentType)

                AddOrUpdate(lNewEquipmentType, lOldEquipmentType, lItemFromDb, aParentID, aParentVersion)

            Next

            If aOldEquipmentTypes.Any() Then

                Remove(aOldEquipmentTypes, aParentID, aParentVersion)

            End If

        End Sub

        ''' <summary>
        ''' The presence of a stored row, not of an old DTO, decides between insert and update.
        ''' </summary>
        Private Sub AddOrUpdate(aNewEquipmentTypeDTO As EquipmentTypeLinkDTO, aOldEquipmentTypeDTO As EquipmentTypeLinkDTO, lItemFromDb As RndvMtEqTp, aParentId As Decimal?, aParentVersion As Decimal?)

            If lItemFromDb Is Nothing Then
                AddMethodDefinitionEquipmentType(aNewEquipmentTypeDTO, aParentId, aParentVersion)
            Else
                UpdateMethodDefinitionEquipmentType(aNewEquipmentTypeDTO, aOldEquipmentTypeDTO, lItemFromDb)
            End If

        End Sub

        ''' <summary>
        ''' The baseline is the paired old DTO when there is one, otherwise the stored row mapped to
        ''' a DTO; the row is only touched when the new DTO differs from that baseline.
        ''' </summary>
        Private Sub UpdateMethodDefinitionEquipmentType(aNewEquipmentTypeDTO As EquipmentTypeLinkDTO,
                                                        aOldEquipmentTypeDTO As EquipmentTypeLinkDTO, aItemFromDb As RndvMtEqTp)

            Dim lCompareLogic = Utilities.CompareObjectsUtils.GetObjectComparer(GetType(EquipmentTypeLinkDTO))
            Dim lOldEquipmentTypeDTO = New EquipmentTypeLinkDTO()

            If aOldEquipmentTypeDTO IsNot Nothing Then
                lOldEquipmentTypeDTO = aOldEquipmentTypeDTO
            Else
                Common.CustomMapper.Map(aItemFromDb, lOldEquipmentTypeDTO)
            End If

            Dim lComparison = lCompareLogic.Compare(aNewEquipmentTypeDTO, lOldEquipmentTypeDTO)

            If lComparison.Differences.Any() Then

                ' A fresh mapping of the stored row is passed to SetObjectDifferenceOnly,
                ' whichever baseline was used for the comparison.
                Dim lOldEquipmentTypeLnkDTO = New EquipmentTypeLinkDTO()
                Common.CustomMapper.Map(aItemFromDb, lOldEquipmentTypeLnkDTO)
                lComparison.SetObjectDifferenceOnly(lOldEquipmentTypeLnkDTO)

                ' The row was matched on this same EQ_TP, so the lookup key equals the stored one;
                ' the row is then stamped with the update WHAT marker.
                aItemFromDb.RndvEqTp = Me.Session.Context.RndvEqTp.FindFast(Me.Session.Context, aNewEquipmentTypeDTO.EQ_TP)
                aItemFromDb.WHAT = Enums.What.UpdateFromCassandraSave.ToString()
            End If

        End Sub

        ''' <summary>
        ''' EQ_TP, parent id and version must have values, since .Value throws
        ''' InvalidOperationException on an empty Nullable.
        ''' </summary>
        Private Sub AddMethodDefinitionEquipmentType(aNewEquipmentTypeDTO As EquipmentTypeLinkDTO, aParentId As Decimal?, aParentVersion As Decimal?)

            Dim lNewEquipmentType = New RndvMtEqTp() With {
                .EQ_TP = aNewEquipmentTypeDTO.EQ_TP.Value
            }

            lNewEquipmentType.MT = aParentId.Value
            lNewEquipmentType.VERSION = aParentVersion.Value
            ' The stored sequence comes from GetSequenceNumber, not from the DTO's Sequence, so a
            ' new link is placed after the current highest sequence.
            lNewEquipmentType.SEQ = GetSequenceNumber(aParentId, aParentVersion)

            Dim lEquipmentType = Me.Session.Context.RndvEqTp.FindFast(Me.Session.Context, aNewEquipmentTypeDTO.EQ_TP)
            lNewEquipmentType.RndvEqTp = lEquipmentType
            lNewEquipmentType.WHAT = Enums.What.CreateFromTechnologySupport.ToString()

            Me.Session.Context.RndvMtEqTp.AddFast(Me.Session.Context, lNewEquipmentType)

        End Sub

        ''' <summary>
        ''' Each leftover old item is expected to have a stored row with the same key; it is stamped
        ''' DeletedFromTechnologySupport before RemoveFast is called on it.
        ''' </summary>
        Private Sub Remove(aOldEquipmentTypes As List(Of EquipmentTypeLinkDTO), aParentID As Decimal?, aParentVersion As Decimal?)

            For Each lOldEquipmentType In aOldEquipmentTypes

                Dim lItemToRemove = Me.Session.Context.RndvMtEqTp.FirstOrDefault(Function(lMtEqTp) lMtEqTp.MT = aParentID AndAlso
                                                                                     lMtEqTp.VERSION = aParentVersion AndAlso
                                                                                     lMtEqTp.SEQ = lOldEquipmentType.Sequence AndAlso
                                                                                     lMtEqTp.EQ_TP = lOldEquipmentType.EQ_TP)

                lItemToRemove.RndvEqTp = Me.Session.Context.RndvEqTp.FindFast(Me.Session.Context, lOldEquipmentType.EQ_TP)
                lItemToRemove.WHAT = Enums.What.DeletedFromTechnologySupport.ToString()

                Me.Session.Context.RndvMtEqTp.RemoveFast(Me.Session.Context, lItemToRemove)

            Next

        End Sub

        ''' <summary>
        ''' Returns one past the highest SEQ among stored rows and rows in the context's Local cache
        ''' for this method version.
        ''' </summary>
        Private Function GetSequenceNumber(aParentId As Decimal?, aParentVersion As Decimal?) As Decimal

            Dim lLastMethodDefinitionEquipmentType = Me.Session.Context.RndvMtEqTp.Where(
                Function(lMtEqTp) lMtEqTp.MT = aParentId AndAlso lMtEqTp.VERSION = aParentVersion).ToList()

            ' Local includes rows added earlier in the same Save loop if AddFast put them in the
            ' set, so two additions after sequences 1 and 2 get 3 and then 4. Rows present in both
            ' sources are counted twice, which does not change Max.
            lLastMethodDefinitionEquipmentType.AddRange(Me.Session.Context.RndvMtEqTp.Local.Where(
                Function(lMtEqTp) lMtEqTp.MT = aParentId AndAlso lMtEqTp.VERSION = aParentVersion).ToList())

            ' With no rows for this method version, the first link gets sequence 1.
            If Not lLastMethodDefinitionEquipmentType.Any() Then Return 1

            Return lLastMethodDefinitionEquipmentType.Max(Function(x) x.SEQ) + 1

        End Function

    End Class
End Namespace
