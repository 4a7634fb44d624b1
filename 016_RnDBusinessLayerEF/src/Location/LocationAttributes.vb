' Reads and writes the attributes attached to a location, converting between RndvLoAu link rows
' and AttributeDTO objects. GetHeaders builds one DTO per link row of a location, filled from the
' linked attribute. Update compares a new DTO list with an old one and, only when they differ,
' Save matches each new item to an old one by parent, ID and sequence, adds or updates its row,
' and then deletes the rows of old items left unmatched. Added rows take the next sequence number
' among the pending and stored rows of the same location.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Location
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.EF
Namespace Location
Public Class LocationAttributes
    Inherits BusinessObject
    Implements ILocationAttributes


    Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Throws InconsistencyException when a link row's attribute cannot be resolved; otherwise the
    ''' mapped attribute fields come first, and the link's parent, sequence and value then overwrite
    ''' them.
    ''' </summary>
    Friend Function GetHeaders(ByVal aId As Decimal?) As IQueryable(Of AttributeDTO) Implements ILocationAttributes.GetHeaders
        Dim lLocation = Session.Context.RndvLo.FindFast(Session.Context, aId)
        Dim lResultList As New List(Of AttributeDTO)
        For Each lItem As RndvLoAu In lLocation.RndvLoAu
            Dim lRndvAu = New Navigable.NavigableRndvLoAu(Session, lItem, True).RndvAu
            If lRndvAu Is Nothing Then Throw New InconsistencyException(String.Format(GetTranslatedException("AttributeNotFound")))
            Dim lAttributeDTO As New AttributeDTO
            Map(lRndvAu, lAttributeDTO)
            lAttributeDTO.ParentId = aId
            lAttributeDTO.Sequence = lItem.AUSEQ
            lAttributeDTO.Value = lItem.Value
            lResultList.Add(lAttributeDTO)
        Next
        Return lResultList.AsQueryable
    End Function

    ''' <summary>
    ''' The comparison covers the whole lists, so any single difference makes Save process every
    ''' item, changed or not.
    ''' </summary>
    Friend Sub Update(aNewAttributes As IList(Of AttributeDTO), aOldAttributes As List(Of AttributeDTO), aParentId As Decimal?)
        Dim lComparisonResult = CompareObjectsUtils.GetObjectComparer.Compare(aNewAttributes, aOldAttributes)

        If lComparisonResult.Differences.Any Then
            Save(aNewAttributes, aOldAttributes, aParentId)
        End If
    End Sub

    ''' <summary>
    ''' aOldAttributes is changed in place: matched items are removed, so after the loop it holds
    ''' only old items with no new counterpart, and their rows are deleted.
    ''' </summary>
    Private Sub Save(aNewAttributes As IEnumerable(Of AttributeDTO), aOldAttributes As ICollection(Of AttributeDTO), aParentId As Decimal?)
        For Each lNewAttribute In aNewAttributes
            ' The parent is set before matching so that both the old-item match and the database
            ' lookup use the caller's parent.
            lNewAttribute.ParentId = aParentId

            Dim lOldAttribute = aOldAttributes.FirstOrDefault(Function(aX) aX.ParentId = lNewAttribute.ParentId AndAlso aX.ID = lNewAttribute.ID AndAlso aX.Sequence = lNewAttribute.Sequence)
            Dim lItemFromDb = Session.Context.RndvLoAu.FindFast(Session.Context, lNewAttribute.ParentId, lNewAttribute.ID, lNewAttribute.Sequence)
            ' Removing the match here keeps it out of the deletion pass below.
            If lOldAttribute IsNot Nothing Then aOldAttributes.Remove(lOldAttribute)

            AddOrUpdate(lNewAttribute, lOldAttribute, lItemFromDb)
        Next


        ' Old items whose rows no longer exist are skipped rather than removed.
        Dim lItemsForDeletion As IEnumerable(Of RndvLoAu) = aOldAttributes.Select(Function(lOldProtocol) Session.Context.RndvLoAu.FindFast(Session.Context, lOldProtocol.ParentId, lOldProtocol.ID, lOldProtocol.Sequence.Value)) _
                                                                .Where(Function(lItemFromDatabase) lItemFromDatabase IsNot Nothing)
        For Each lItemForDeletion In lItemsForDeletion
            Session.Context.RndvLoAu.RemoveFast(Session.Context, lItemForDeletion)
        Next
    End Sub

    ''' <summary>
    ''' Whether a stored row exists, not whether an old DTO matched, decides between insert and
    ''' update.
    ''' </summary>
    Private Sub AddOrUpdate(aNewAttribute As AttributeDTO, aOldAttribute As AttributeDTO, aItemFromDb As RndvLoAu)
        If aItemFromDb Is Nothing Then
            AddAttribute(aNewAttribute)
            Exit Sub
        End If

        UpdateAttribute(aNewAttribute, aOldAttribute, aItemFromDb)
    End Sub

    Private Sub AddAttribute(aNewAttribute As AttributeDTO)
        Dim lNewAttribute As New RndvLoAu
        lNewAttribute.AU = aNewAttribute.ID
        lNewAttribute.AU_VERSION = -1

        lNewAttribute.LO = aNewAttribute.ParentId
        lNewAttribute.VALUE = aNewAttribute.Value

        ' The DTO's own Sequence is ignored; the new row gets the next free number for its
        ' location.
        lNewAttribute.AUSEQ = GetSequenceNumber(aNewAttribute.ParentId)

        Session.Context.RndvLoAu.AddFast(Session.Context, lNewAttribute)
    End Sub

    ''' <summary>
    ''' Pending tracked rows are merged with stored ones so several adds in one Save get distinct
    ''' numbers. For example, stored sequences 1 and 2 plus one pending 3 give 4, and a location
    ''' with no rows gives 1.
    ''' </summary>
    Private Function GetSequenceNumber(aParentId As Decimal?) As Decimal
        Dim lLocalItems = Session.Context.RndvLoAu.Local.Where(Function(aX) aX.LO = aParentId.Value).ToList
        lLocalItems.AddRange(Session.Context.RndvLoAu.Where(Function(aX) aX.LO = aParentId.Value).ToList)
        If Not lLocalItems.Any Then Return 1
        Return lLocalItems.Select(Function(aX) aX.AUSEQ).Max + 1
    End Function

    ''' <summary>
    ''' If no old DTO was matched, the stored row is the baseline. Only the fields that differ are
    ''' applied to a DTO of the stored row, so unchanged fields keep their stored values.
    ''' </summary>
    Private Sub UpdateAttribute(aNewAttribute As AttributeDTO, aOldAttribute As AttributeDTO, aItemFromDb As RndvLoAu)
        Dim lComparer = CompareObjectsUtils.GetObjectComparer
        Dim lOldDataTransferObject As New AttributeDTO
        If aOldAttribute IsNot Nothing Then
            lOldDataTransferObject = aOldAttribute
        Else
            Map(aItemFromDb, lOldDataTransferObject)
        End If
        Dim lComparison As ComparisonResult = lComparer.Compare(aNewAttribute, lOldDataTransferObject)
        If lComparison.Differences.Any Then
            Dim lDataTransferObject As New AttributeDTO
            Map(aItemFromDb, lDataTransferObject)

            lComparison.SetObjectDifferenceOnly(lDataTransferObject)
            Dim lSequence As Decimal = lDataTransferObject.Sequence
            ' Sequence is one of the values a row is looked up by, so a changed sequence replaces
            ' the row instead of editing it.
            If lSequence.CompareTo(lOldDataTransferObject.Sequence) <> 0 Then
                ' The stored values are copied before removal so the new row starts from them
                ' before the changes are mapped over.
                Dim lNewItem = New RndvLoAu With {.AU = aItemFromDb.AU,
                                                  .AUSEQ = aItemFromDb.AUSEQ,
                                                  .AU_VERSION = aItemFromDb.AU_VERSION,
                                                  .LO = aItemFromDb.LO,
                                                  .VALUE = aItemFromDb.VALUE}
                Session.Context.RndvLoAu.RemoveFast(Session.Context, aItemFromDb)
                Map(lDataTransferObject, lNewItem)
                Session.Context.RndvLoAu.AddFast(Session.Context, lNewItem)
            Else
                Map(lDataTransferObject, aItemFromDb)
            End If
        End If
    End Sub
End Class
End Namespace
