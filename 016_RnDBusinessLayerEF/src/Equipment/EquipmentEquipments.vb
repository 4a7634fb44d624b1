' Manages the links between a parent equipment and its child equipments, stored as RndvEqEq rows
' keyed by parent ID and version plus child ID and version. GetAssignedEquipments reads a parent's
' link rows and maps each linked child RndvEq into an EquipmentHeaderDTO. Update compares the
' edited list with the previous list and calls Save only when they differ. Save validates the new
' list, then passes each item to AddOrUpdate, which either inserts a link or compares the item
' against its earlier state; old items with no match are passed to Remove. Adding and removing a
' link both set an audit WHAT value with the child's short description, and insert an event on the
' parent when its navigation property is loaded.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Security
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Equipment
    Public Class EquipmentEquipments
        Inherits BusinessObject

#Region " Constructor "

        Friend Sub New(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region " Methods "

        Public Function GetAssignedEquipments(ByVal aEquipmentId As Decimal, aEquipmentVersion As Decimal) As IEnumerable(Of EquipmentHeaderDTO)
            Dim lEquipmentsRepo = Session.Context.RndvEqEq
            ' The link rows are materialised with ToList first, so the loop below runs a separate
            ' child lookup for each row rather than a join.
            Dim lEquipmentEquipmentsFromDb = (From lEqEq In lEquipmentsRepo
                                             Where lEqEq.EQ = aEquipmentId AndAlso lEqEq.VERSION = aEquipmentVersion
                                             Select lEqEq).ToList
            Dim lEquipments As New List(Of EquipmentHeaderDTO)

            Dim lEquipmentRepo = Session.Context.RndvEq

            For Each lEqEq In lEquipmentEquipmentsFromDb
                ' FirstOrDefault yields Nothing when no equipment matches the child key, and that
                ' value is passed straight to the mapper.
                Dim lEquipmentFromDb = (From lEq In lEquipmentRepo
                                        Where lEq.EQ = lEqEq.EQ_CHILD AndAlso lEq.VERSION = lEqEq.EQ_CHILD_VERSION
                                        Select lEq).FirstOrDefault
                Dim lEquipment As New EquipmentHeaderDTO()

                CustomMapper.Map(lEquipmentFromDb, lEquipment)
                lEquipments.Add(lEquipment)
            Next
            ' Sorting and AsQueryable work on the in-memory list, so callers can query the result
            ' without touching the database again.
            Return lEquipments.OrderBy(Function(aX) aX.Description).AsQueryable

        End Function

        ''' <summary>
        ''' Returns True only when a difference was found and Save ran. For example, lists that hold
        ''' the same two children with equal fields return False and write nothing. Note that Save
        ''' removes matched entries from aOldEquipments.
        ''' </summary>
        Friend Function Update(ByVal aNewEquipments As List(Of EquipmentHeaderDTO), ByVal aOldEquipments As List(Of EquipmentHeaderDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?) As Boolean
            'Before saving, check if there are any changes at all
            'to avoid a Domino-effect of trigger execution (e.g. SYS_NUMBER trigger not producing always the same numbers...)
            Dim lCompareLogic = CompareObjectsUtils.GetObjectComparer()
            ' The comparison runs on the whole lists, so a change in any field of any item, or a
            ' different item count, counts as a difference.
            Dim lComparisonResult = lCompareLogic.Compare(aNewEquipments, aOldEquipments)
            If lComparisonResult.Differences.Any() Then
                Save(aNewEquipments, aOldEquipments, aParentId, aParentVersion)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Any exception thrown here stops the save before any row is added or removed, because
        ''' both validation loops run first.
        ''' </summary>
        Private Sub Save(ByVal aNewEquipments As List(Of EquipmentHeaderDTO), ByVal aOldEquipments As List(Of EquipmentHeaderDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            For Each lItem In aNewEquipments
                Dim lItemCopy = lItem
                ' An item is a duplicate when another item has the same ID and ObjectVersion. For
                ' example, two entries with ID 5 and version 1 give a count of 2 and throw.
                If aNewEquipments.FindAll(Function(x) x.ID.Equals(lItemCopy.ID) AndAlso x.ObjectVersion.Equals(lItemCopy.ObjectVersion)).Count > 1 Then
                    Throw New BusinessException(String.Format(GetTranslatedException("MultipleEquipmentEquipment")))
                End If
            Next
            ' A parent cannot be assigned to itself. The check matches both ID and ObjectVersion
            ' against the parent key.
            If aNewEquipments.FirstOrDefault(Function(x) x.ID.Equals(aParentId) AndAlso x.ObjectVersion.Equals(aParentVersion)) IsNot Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("EquipmentAssignFailed")))
            End If

            For Each lItem In aNewEquipments
                Dim lItemCopy = lItem
                'check if there is an item with the same composite key in the old list
                Dim lItemOldRes = aOldEquipments.FirstOrDefault(Function(e) e.ID.Equals(lItemCopy.ID) AndAlso e.ObjectVersion.Equals(lItemCopy.ObjectVersion))
                ' The existing link row is looked up by the parent key and the child ID only. The
                ' child version is not passed.
                Dim lItemFromDb = Session.Context.RndvEqEq.FindFast(Session.Context, aParentId, aParentVersion, lItem.ID)

                If lItemOldRes IsNot Nothing Then
                    ' Matched items are removed from the caller's old list. Whatever is left after
                    ' the loop is the set of links the user dropped.
                    aOldEquipments.Remove(lItemOldRes)
                End If
                'If yes, then update it on db
                AddOrUpdate(lItem, lItemOldRes, lItemFromDb, aParentId, aParentVersion)
            Next

            ' Remove runs only after all adds and updates, and only on the unmatched leftovers.
            If aOldEquipments.Count > 0 Then
                Remove(aOldEquipments, aParentId, aParentVersion)
            End If

        End Sub

        ''' <summary>
        ''' Each leftover item is expected to have a link row under this parent. The row's
        ''' properties are used without a check for Nothing.
        ''' </summary>
        Private Sub Remove(ByVal aOldEquipments As List(Of EquipmentHeaderDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            ' remove what is left in aOldItems but not saved in db
            For Each lItem In aOldEquipments
                Dim lItemCopy = lItem
                Dim lItemFromDb = (From lEq In Session.Context.RndvEqEq
                                   Where lEq.EQ = aParentId AndAlso lEq.VERSION = aParentVersion AndAlso
                                       lEq.EQ_CHILD = lItemCopy.ID AndAlso lEq.EQ_CHILD_VERSION = lItemCopy.ObjectVersion).FirstOrDefault

                ' WHAT must be set before SetAuditWhatDescription, because that call receives this
                ' value.
                lItemFromDb.WHAT = What.RemoveEquipFromEquip.ToString()

                ' The child equipment is loaded only to supply its short description to the audit
                ' fields.
                Dim lEquip As RndvEq = Session.Context.RndvEq.FindFast(Session.Context, lItemFromDb.EQ_CHILD, lItemFromDb.EQ_CHILD_VERSION)
                Dim lAuditAdditionalFields As New Dictionary(Of String, Object)
                lAuditAdditionalFields.Add("EQ_CHILD_SHORT_DESC", lEquip.SHORT_DESC)
                lItemFromDb.SetAuditWhatDescription(lItemFromDb.WHAT, Session, Nothing, lAuditAdditionalFields)
                ' The event is written only when the parent navigation is loaded on the link row.
                ' The row is removed either way.
                If Not lItemFromDb.RndvEq Is Nothing Then
                    MyBase.InsertEvent(lItemFromDb.RndvEq, EventType.EquipmentRemovedFromEquipment,
                        New CustomKeyValuePair(Of String, Object)("EQ_CHILD", lItemFromDb.EQ_CHILD),
                        New CustomKeyValuePair(Of String, Object)("EQ_CHILD_VERSION", lItemFromDb.EQ_CHILD_VERSION))
                End If
                Session.Context.RndvEqEq.RemoveFast(Session.Context, lItemFromDb)

            Next
        End Sub

        ''' <summary>
        ''' Whether a link row exists in the database decides the path, not whether the item was in
        ''' the old list.
        ''' </summary>
        Private Sub AddOrUpdate(ByVal aNewEquipment As EquipmentHeaderDTO, ByVal aOldEquipment As EquipmentHeaderDTO, ByVal aItemFromDb As RndvEqEq, aParentId As Decimal?, aParentVersion As Decimal?)
            If aItemFromDb Is Nothing Then
                AddEquipment(aNewEquipment, aParentId, aParentVersion)
            Else
                UpdateEquipment(aNewEquipment, aOldEquipment, aItemFromDb)
            End If
        End Sub

        Private Sub AddEquipment(ByVal aNewEquipment As EquipmentHeaderDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            ' Guards the .Value calls below, which need both parent key parts.
            TypeHelpers.ThrowForNothing(aParentId, aParentVersion, "AddEquipment")
            Dim lEquipment As RndvEqEq

            lEquipment = New RndvEqEq() With {.EQ = aParentId.Value, .VERSION = aParentVersion.Value,
                              .EQ_CHILD = aNewEquipment.ID.Value, .EQ_CHILD_VERSION = aNewEquipment.ObjectVersion.Value}
            lEquipment.WHAT = What.AddLinkToEquip.ToString()
            Dim lAuditAdditionalFields As New Dictionary(Of String, Object)
            lAuditAdditionalFields.Add("EQ_CHILD_SHORT_DESC", aNewEquipment.ShortDescription)
            lEquipment.SetAuditWhatDescription(lEquipment.WHAT, Session, Nothing, lAuditAdditionalFields)

            ' After the row is added, the child navigation is filled in from RndvEq so the new
            ' link refers to the child entity.
            Session.Context.RndvEqEq.AddFast(Session.Context, lEquipment)
            lEquipment.RndvEqChild = Session.Context.RndvEq.FindFast(Session.Context, lEquipment.EQ_CHILD, lEquipment.EQ_CHILD_VERSION)
            If Not lEquipment.RndvEq Is Nothing Then
                MyBase.InsertEvent(lEquipment.RndvEq, EventType.EquipmentAssignedToEquipment,
                    New CustomKeyValuePair(Of String, Object)("EQ_CHILD", lEquipment.EQ_CHILD),
                    New CustomKeyValuePair(Of String, Object)("EQ_CHILD_VERSION", lEquipment.EQ_CHILD_VERSION))
            End If
        End Sub

        ''' <summary>
        ''' Only the child equipment's own fields are compared here. The link row itself is never
        ''' changed.
        ''' </summary>
        Private Sub UpdateEquipment(ByVal aNewEquipment As EquipmentHeaderDTO, ByVal aOldEquipment As EquipmentHeaderDTO, ByVal aItemFromDb As RndvEqEq)
            Dim lItemCopy = aItemFromDb
            Dim lCompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(EquipmentHeaderDTO))
            Dim lOriginalItem As EquipmentHeaderDTO = New EquipmentHeaderDTO
            ' If the item had no earlier state, it is compared against the child equipment's
            ' current database values.
            If Not aOldEquipment Is Nothing Then
                lOriginalItem = aOldEquipment
            Else
                CustomMapper.Map((From lEq In Session.Context.RndvEq
                                  Where lEq.EQ = lItemCopy.EQ_CHILD AndAlso lEq.VERSION = lItemCopy.EQ_CHILD_VERSION
                                  Select lEq).FirstOrDefault, lOriginalItem)
            End If
            Dim lComparisonResult = lCompareLogic.Compare(aNewEquipment, lOriginalItem)
            If lComparisonResult.Differences.Any Then
                'save Item
                Dim lNewItem = New EquipmentHeaderDTO()
                Dim lEquipFromDb = (From lEq In Session.Context.RndvEq
                                    Where lEq.EQ = lItemCopy.EQ_CHILD AndAlso lEq.VERSION = lItemCopy.EQ_CHILD_VERSION
                                    Select lEq).FirstOrDefault
                CustomMapper.Map(lEquipFromDb, lNewItem)
                ' The child entity is reloaded and mapped again so that only the detected
                ' differences are applied to a fresh DTO.
                lComparisonResult.SetObjectDifferenceOnly(lNewItem)
                ' Marks the child entity's edit with AttribEditNoRetro. This is set only when a
                ' difference was found.
                lEquipFromDb.WHAT = What.AttribEditNoRetro.ToString()
            End If
        End Sub

#End Region

    End Class
End Namespace
