' Reads and stages changes to the equipment-type links of one cell within one method version, held
' in the RndvMtCellEqTp set of the session's context. GetHeaders loads the stored links, looks up
' each one's RndvEqTp row for its descriptions, and returns them ordered by sequence. Update
' compares a new list with an old one and runs Save only when they differ. Save pairs each new
' entry with an old entry, adds or updates its row, and then deletes the rows of any old entries
' left unpaired. All changes go only into Session.Context, and nothing here commits them.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods

Namespace MethodDefinition

    ''' <summary>
    ''' Every method works through the context of the session handed to the constructor, and each
    ''' one requires the MethodDefinition license.
    ''' </summary>
    Public Class MethodCellEquipmentTypes
        Inherits BusinessObject

        Friend Sub New(aSession As ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Public Functions"

        <RequiredLicense(SystemLicense.MethodDefinition)>
        Public Function GetHeaders(ByVal aMethodID As Decimal?, ByVal aMethodVersion As Decimal?, ByVal aCellId As Decimal?) As List(Of EquipmentTypeLinkDTO)

            Dim lheaders As New List(Of EquipmentTypeLinkDTO)

            ' The query runs once and is materialised with ToList before the loop starts, because
            ' the loop then sends its own query for each item.
            Dim lMethodCellEquipmentTypesItems As List(Of RndvMtCellEqTp) = Session.Context.RndvMtCellEqTp.Where(Function(lMtCellEqTp) lMtCellEqTp.MT = aMethodID AndAlso lMtCellEqTp.VERSION = aMethodVersion AndAlso lMtCellEqTp.CELL = aCellId).ToList()
            For Each Item As RndvMtCellEqTp In lMethodCellEquipmentTypesItems
                Dim newDTO As New EquipmentTypeLinkDTO
                newDTO.ParentId = aMethodID
                newDTO.ParentVersion = aMethodVersion
                newDTO.SecondaryId = aCellId
                newDTO.Sequence = Item.SEQ
                newDTO.EQ_TP = Item.EQ_TP
                ' This is one extra query per link. It expects a matching equipment type row for
                ' each link, since the two lines below read the found row directly.
                Dim lEquipmentType As RndvEqTp = Session.Context.RndvEqTp.Where(Function(lEqTp) lEqTp.EQ_TP = newDTO.EQ_TP).FirstOrDefault()
                newDTO.Description = lEquipmentType.DESCRIPTION
                newDTO.ShortDescription = lEquipmentType.SHORT_DESC
                lheaders.Add(newDTO)
            Next

            ' The sort happens in memory by Sequence, so rows read back as 3, 1, 2 are returned as
            ' 1, 2, 3. AsQueryable followed by ToList only yields a new list.
            Return lheaders.OrderBy(Function(aX) aX.Sequence).AsQueryable().ToList()

        End Function

#End Region

#Region "Update Functions"

        <RequiredLicense(SystemLicense.MethodDefinition)>
        Friend Sub Update(ByVal lNewEquipmentTypesList As IEnumerable(Of EquipmentTypeLinkDTO), ByVal aOldEquipmentTypesList As List(Of EquipmentTypeLinkDTO), ByVal aMethodID As Decimal?, aMethodVersion As Decimal?, ByVal aCellID As Decimal?)
            ' If the comparer reports no differences between the two lists, nothing is staged, so
            ' an unchanged list costs only the comparison.
            Dim lComparisonResult = CompareObjectsUtils.GetObjectComparer().Compare(lNewEquipmentTypesList, aOldEquipmentTypesList)
            If lComparisonResult.Differences.Any Then
                ' Save removes the matched entries from aOldEquipmentTypesList itself, so the
                ' caller's old list is changed after this call.
                Save(lNewEquipmentTypesList, aOldEquipmentTypesList, aMethodID, aMethodVersion, aCellID)
            End If
        End Sub

        <RequiredLicense(SystemLicense.MethodDefinition)>
        Private Sub Save(ByVal aNewEquipmentTypes As IEnumerable(Of EquipmentTypeLinkDTO), ByVal aOldEquipmentTypes As List(Of EquipmentTypeLinkDTO), ByVal aMethodId As Decimal?, aMethodVersion As Decimal?, ByVal aCellId As Decimal?)
            For Each lNewEquipmentTypeDTO As EquipmentTypeLinkDTO In aNewEquipmentTypes
                Dim lOldEquipmentTypeDTO As EquipmentTypeLinkDTO = aOldEquipmentTypes.FirstOrDefault(Function(x)
                                                                                                         ' Matched by sequence and type, the same fields that
                                                                                                         ' find the stored row here and in Remove.
                                                                                                         Return x.Sequence.Equals(lNewEquipmentTypeDTO.Sequence) AndAlso
                                                                                                         x.EQ_TP.Equals(lNewEquipmentTypeDTO.EQ_TP)
                                                                                                     End Function)

                ' The stored row is found by method, version, sequence, type and cell together. It
                ' is Nothing when the new entry has no row yet, and AddOrUpdate uses that to
                ' choose between adding and updating.
                Dim lItemFromDb As RndvMtCellEqTp = Session.Context.RndvMtCellEqTp.Where(Function(lMtCellEqTp) lMtCellEqTp.MT = aMethodId AndAlso
                                                                                         lMtCellEqTp.VERSION = aMethodVersion AndAlso
                                                                                         lMtCellEqTp.SEQ = lNewEquipmentTypeDTO.Sequence AndAlso
                                                                                         lMtCellEqTp.EQ_TP = lNewEquipmentTypeDTO.EQ_TP AndAlso
                                                                                         lMtCellEqTp.CELL = aCellId).FirstOrDefault()

                If lOldEquipmentTypeDTO IsNot Nothing Then
                    ' Matched entries are taken out of the caller's old list, so whatever is left
                    ' afterwards is deleted below.
                    aOldEquipmentTypes.Remove(lOldEquipmentTypeDTO)
                End If
                ' Every new entry reaches AddOrUpdate, whether or not an old entry matched. A
                ' matched old entry is passed on as the baseline for the update comparison.
                AddOrUpdate(lNewEquipmentTypeDTO, lOldEquipmentTypeDTO, lItemFromDb, aMethodId, aMethodVersion, aCellId)
            Next

            ' For example, take old entries (1,A),(2,B) and new entries (1,A),(3,C). (1,A) is
            ' matched and taken out of the old list, and (3,C) is added. Only (2,B) is left, so
            ' its row is removed.
            If aOldEquipmentTypes.Any Then
                Remove(aOldEquipmentTypes, aMethodId, aMethodVersion, aCellId)
            End If
        End Sub

        <RequiredLicense(SystemLicense.MethodDefinition)>
        Private Sub AddOrUpdate(ByVal aNewEquipmentTypeDTO As EquipmentTypeLinkDTO, ByVal aOldEquipmentTypeDTO As EquipmentTypeLinkDTO, lItemFromDb As RndvMtCellEqTp, ByVal aMethodId As Decimal?, aMethodVersion As Decimal?, ByVal aCellId As Decimal?)

            ' An added row does not keep the DTO's Sequence. GetSequenceNumber assigns a fresh
            ' one, so a later lookup by the DTO's sequence may not find that row.
            If lItemFromDb Is Nothing Then
                AddMethodCellEquipmentType(aNewEquipmentTypeDTO, aMethodId, aMethodVersion, aCellId)
            Else
                UpdateMethodCellEquipmentType(aNewEquipmentTypeDTO, aOldEquipmentTypeDTO, lItemFromDb)
            End If
        End Sub

#End Region

#Region "CUD Functions (field object)"

        <RequiredLicense(SystemLicense.MethodDefinition)>
        Private Sub UpdateMethodCellEquipmentType(ByVal aNewEquipmentTypeDTO As EquipmentTypeLinkDTO, ByVal aOldEquipmentTypeDTO As EquipmentTypeLinkDTO, ByVal aItemFromDb As RndvMtCellEqTp)

            Dim lObjectComparer = CompareObjectsUtils.GetObjectComparer(GetType(EquipmentTypeLinkDTO))
            Dim lOldEquipmentTypeLinkDTO As New EquipmentTypeLinkDTO
            ' A matched old DTO is used as it is. Without one, the baseline is rebuilt from the
            ' stored row, so the comparison always has something to compare against.
            If aOldEquipmentTypeDTO IsNot Nothing Then
                lOldEquipmentTypeLinkDTO = aOldEquipmentTypeDTO
            Else
                CustomMapper.Map(aItemFromDb, lOldEquipmentTypeLinkDTO)
            End If

            Dim lComparisonResult = lObjectComparer.Compare(aNewEquipmentTypeDTO, lOldEquipmentTypeLinkDTO)
            If lComparisonResult.Differences.Any Then
                ' When the new DTO differs from the baseline, the comparison result is handed to
                ' SetObjectDifferenceOnly together with a fresh DTO mapped from the stored row.
                Dim lNewEquipmentTypeLinkDTO As New EquipmentTypeLinkDTO
                CustomMapper.Map(aItemFromDb, lNewEquipmentTypeLinkDTO)
                lComparisonResult.SetObjectDifferenceOnly(lNewEquipmentTypeLinkDTO)
            End If
        End Sub

        <RequiredLicense(SystemLicense.MethodDefinition)>
        Private Sub AddMethodCellEquipmentType(ByVal aNewEquipmentTypeDTO As EquipmentTypeLinkDTO, aMethodId As Decimal?, aMethodVersion As Decimal?, aCellId As Decimal?)

            Dim lMethodCellEquipmentTypeToAdd As New RndvMtCellEqTp
            ' Value throws InvalidOperationException when a nullable is Nothing. Adding a row
            ' therefore needs the type, method, version and cell to all have values.
            lMethodCellEquipmentTypeToAdd.EQ_TP = aNewEquipmentTypeDTO.EQ_TP.Value
            lMethodCellEquipmentTypeToAdd.MT = aMethodId.Value
            lMethodCellEquipmentTypeToAdd.VERSION = aMethodVersion.Value
            lMethodCellEquipmentTypeToAdd.CELL = aCellId.Value

            'Creates the Sequence Number
            lMethodCellEquipmentTypeToAdd.SEQ = GetSequenceNumber(aMethodId, aMethodVersion, aCellId)

            'Add to DB.
            Session.Context.RndvMtCellEqTp.AddFast(Session.Context, lMethodCellEquipmentTypeToAdd)

        End Sub

        <RequiredLicense(SystemLicense.MethodDefinition)>
        Private Sub Remove(ByVal aOldEquipmentTypes As List(Of EquipmentTypeLinkDTO), aMethodId As Decimal?, aMethodVersion As Decimal?, ByVal aCellId As Decimal?)

            ' Each entry passed in here was left unmatched by Save, so its stored row is looked up
            ' with the same five fields Save uses.
            For Each lEquipmentTypeToRemove As EquipmentTypeLinkDTO In aOldEquipmentTypes

                Dim lItemToRemove As RndvMtCellEqTp = Session.Context.RndvMtCellEqTp.Where(Function(lMtCellEqTp) lMtCellEqTp.MT = aMethodId AndAlso
                                                                                             lMtCellEqTp.VERSION = aMethodVersion AndAlso
                                                                                             lMtCellEqTp.SEQ = lEquipmentTypeToRemove.Sequence AndAlso
                                                                                             lMtCellEqTp.EQ_TP = lEquipmentTypeToRemove.EQ_TP AndAlso
                                                                                             lMtCellEqTp.CELL = aCellId).FirstOrDefault()

                Session.Context.RndvMtCellEqTp.RemoveFast(Session.Context, lItemToRemove)
            Next

        End Sub

#End Region

#Region "Sequence Number"

        <RequiredLicense(SystemLicense.MethodDefinition)>
        Private Function GetSequenceNumber(ByVal aParentId As Decimal?, aParentVersion As Decimal?, ByVal aCellId As Decimal?) As Decimal

            ' Stored rows are joined with Local, the context's tracked rows, which include rows
            ' added earlier in this pass but not yet saved. Without Local, several adds in one
            ' Save would all get the same number.
            Dim lList As List(Of RndvMtCellEqTp) = Session.Context.RndvMtCellEqTp.Where(Function(lMtCellEqTp) lMtCellEqTp.MT = aParentId AndAlso
                                                                                            lMtCellEqTp.VERSION = aParentVersion AndAlso
                                                                                            lMtCellEqTp.CELL = aCellId).ToList()
            lList.AddRange(Session.Context.RndvMtCellEqTp.Local.Where(Function(lMtCellEqTp) lMtCellEqTp.MT = aParentId AndAlso
                                                                          lMtCellEqTp.VERSION = aParentVersion AndAlso
                                                                          lMtCellEqTp.CELL = aCellId).ToList())
            ' A row that is both stored and tracked is counted twice, which does not change the
            ' maximum. For example, stored 1 and 2 plus a pending 3 give 4, and a cell with no
            ' rows gives 1.
            Return If(Not lList.Any(), Decimal.One, lList.Max(Function(x) x.SEQ) + Decimal.One)

        End Function

#End Region

    End Class

End Namespace
