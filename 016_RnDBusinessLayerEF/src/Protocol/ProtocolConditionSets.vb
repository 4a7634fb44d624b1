' Reads and writes the links between a protocol, identified by id and version, and its condition
' sets (RndvPtCs rows). GetFullRelations loads the protocol and maps each link to a DTO, and it
' fails if a link's condition set cannot be resolved; GetAll queries the links directly. Update
' compares the new and old DTO lists and calls Save only when they differ. Save matches each new
' item against the old list and the database, then inserts or updates it through AddOrUpdate, and
' deletes the old items that are left over. Every change goes through Session.Context, and each
' row it touches is tagged with a What value in WHAT.
Imports System.Data.Entity
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Protocol
    Public Class ProtocolConditionSets
        Inherits BusinessObject
        Implements IProtocolConditionSets

        ''' <summary>
        ''' The session is handed to the base class, and every query and change below goes through
        ''' its Context.
        ''' </summary>
        Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Obtiene un listado de ConditionSet relacionado a ProtocolLine
        ''' </summary>
        ''' <param name="aProtocolId">Identificador del protocolo</param>
        ''' <param name="aProtocolVersion">Version del protocolo</param>
        Friend Function GetFullRelations(ByVal aProtocolId As Decimal?, ByVal aProtocolVersion As Decimal?) As IQueryable(Of ProtocolConditionSetDTO) Implements IProtocolConditionSets.GetFullRelations

            ' GetProtocol throws when the protocol does not exist, so the loop below never runs
            ' over Nothing.
            Dim lProtocolDb As RndvPt = GetProtocol(aProtocolId, aProtocolVersion)
            Dim lProtocolRelationsDto As New List(Of ProtocolConditionSetDTO)

            ' An empty link collection gives an empty result, not an error.
            For Each lProtocolRelation As RndvPtCs In lProtocolDb.RndvPtCs
                Dim lProtocolRelationDto As New ProtocolConditionSetDTO
                Common.CustomMapper.Map(lProtocolRelation, lProtocolRelationDto)
                ' The navigable wrapper is built only to check that the linked condition set
                ' resolves; only the DTO mapped above goes into the result.
                Dim lProtocolRelations = New EF.Navigable.NavigableRndvPtCs(Session, lProtocolRelation, True)

                ' A single unresolved condition set aborts the whole listing. The exception names
                ' the link's DESCRIPTION, and the link is not skipped.
                If lProtocolRelations.RndvCs Is Nothing Then
                    Throw New InconsistencyException(String.Format(GetTranslatedException("ConditionSetNotFound"), lProtocolRelation.DESCRIPTION))
                End If

                lProtocolRelationsDto.Add(lProtocolRelationDto)
            Next

            ' The result wraps an in-memory list, so any further LINQ on it runs in memory rather
            ' than in the database.
            Return lProtocolRelationsDto.AsQueryable
        End Function

        ''' <summary>
        ''' Obtiene un listado de ConditionSet relacionado a ProtocolLine
        ''' </summary>
        ''' <param name="aId">Identificador del protocolo</param>
        ''' <param name="aVersion">Version del protocolo</param>
        Friend Function GetAll(aId As Decimal?, aVersion As Decimal?) As IEnumerable(Of ConditionSetFullDTO)
            ' ToList runs the query at once, so the returned sequence no longer reflects later
            ' changes to the context.
            Return Session.Context.RndvPtCs.Where(Function(lUvptcs) lUvptcs.PT = aId AndAlso lUvptcs.VERSION = aVersion).Select(Common.CustomMapper.RndvPtCs_FullDto).ToList().AsQueryable
        End Function

        ''' <summary>
        ''' Actualiza el conjunto de condiciones de un protocolo
        ''' </summary>
        ''' <param name="aNewConditionSets">Lista con la informacion actualizada</param>
        ''' <param name="aOldConditionSets">Lista con la información anterior</param>
        ''' <param name="aParentId">Identificador de Protocolo</param>
        ''' <param name="aParentVersion">Version del procolo</param>
        Friend Sub Update(aNewConditionSets As List(Of ProtocolConditionSetDTO),
                          aOldConditionSets As List(Of ProtocolConditionSetDTO),
                          aParentId As Decimal?,
                          aParentVersion As Decimal?)
            ' The whole lists are compared. When there is no difference, nothing is added, updated
            ' or deleted.
            If CompareObjectsUtils.GetObjectComparer().Compare(aNewConditionSets, aOldConditionSets).Differences.Any Then
                ' Save removes matched entries from aOldConditionSets, so the caller's old list is
                ' changed by this call.
                Save(aNewConditionSets, aOldConditionSets, aParentId, aParentVersion)
            End If
        End Sub

        ''' <summary>
        ''' Guarda las relaciones entre un protocolo y conjuntos de condiciones
        ''' </summary>
        ''' <param name="aNewConditionSets">Lista con la informacion actualizada</param>
        ''' <param name="aOldConditionSets">Lista con la información anterior</param>
        ''' <param name="aParentId">Identificador de Protocolo</param>
        ''' <param name="aParentVersion">Version de Protocolo</param>
        Private Sub Save(aNewConditionSets As IEnumerable(Of ProtocolConditionSetDTO),
                         aOldConditionSets As ICollection(Of ProtocolConditionSetDTO),
                         aParentId As Decimal?,
                         aParentVersion As Decimal?)

            ' An old item matches a new one only when Protocol, Version, ProtocolRow and
            ' ConditionSet are all equal.
            For Each lNewConditionSet In aNewConditionSets
                Dim lOldConditionSet = aOldConditionSets.FirstOrDefault(Function(aX) aX.Protocol.Equals(lNewConditionSet.Protocol) AndAlso
                                                                                      aX.Version.Equals(lNewConditionSet.Version) AndAlso
                                                                                      aX.ProtocolRow.Equals(lNewConditionSet.ProtocolRow) AndAlso
                                                                                      aX.ConditionSet.Equals(lNewConditionSet.ConditionSet))
                ' The database lookup uses the parent id and version passed in, not the DTO's own
                ' Protocol and Version, together with its condition set and row.
                Dim lProtocolConditionSetFromDataBase = Session.Context.RndvPtCs.FindFast(Session.Context, aParentId, aParentVersion, lNewConditionSet.ConditionSet, lNewConditionSet.ProtocolRow)

                If lOldConditionSet IsNot Nothing Then
                    ' Whatever remains in the old list after this loop is treated as removed. For
                    ' example, with old {A,B} and new {A,C}: A is matched and dropped from the
                    ' list, C has no old match, and B stays in the list to be deleted.
                    aOldConditionSets.Remove(lOldConditionSet)
                End If

                AddOrUpdate(lNewConditionSet, lOldConditionSet, lProtocolConditionSetFromDataBase, aParentId, aParentVersion)
            Next

            ' Leftover old items with no database row are skipped. WHAT is set before Remove, so
            ' the removed entity carries the delete marker.
            For Each lRndvPtCsDb In aOldConditionSets.Select(Function(lOldConditionSet) Session.Context.RndvPtCs.FindFast(Session.Context, aParentId, aParentVersion, lOldConditionSet.ConditionSet, lOldConditionSet.ProtocolRow)).Where(Function(lItemFromDatabase) lItemFromDatabase IsNot Nothing)
                lRndvPtCsDb.WHAT = What.DbWhatDeleteSimple.ToString()
                Session.Context.RndvPtCs.Remove(lRndvPtCsDb)
            Next
        End Sub

        ''' <summary>
        ''' Adiciona o actualiza un conjunto de condiciones de un protocolo
        ''' </summary>
        ''' <param name="aNewConditionSet">Nuevo valor</param>
        ''' <param name="aOldConditionSet">Valor anterior</param>
        ''' <param name="aItemFromDb">Item de base de datos</param>
        ''' <param name="aParentId">Identificador de protocolo</param>
        ''' <param name="aParentVersion">Version de protocolo</param>
        Private Sub AddOrUpdate(aNewConditionSet As ProtocolConditionSetDTO,
                                aOldConditionSet As ProtocolConditionSetDTO,
                                aItemFromDb As RndvPtCs,
                                aParentId As Decimal?,
                                aParentVersion As Decimal?)
            ' The choice depends on whether a database row exists, not on whether an old DTO
            ' matched. A new item that has an old match but no row is added.
            If aItemFromDb Is Nothing Then
                AddConditionSet(aNewConditionSet, aParentId, aParentVersion)
            Else
                UpdateConditionSet(aNewConditionSet, aOldConditionSet, aItemFromDb)
            End If
        End Sub

        ''' <summary>
        ''' Adiciona un conjunto de condiciones a un protocolo
        ''' </summary>
        ''' <param name="aNewConditionSet">Conjunto de condiciones a guardar</param>
        ''' <param name="aParentId">Identificador del protocolo</param>
        ''' <param name="aParentVersion">Version del protocolo</param>
        Private Sub AddConditionSet(aNewConditionSet As ProtocolConditionSetDTO,
                                    aParentId As Decimal?,
                                    aParentVersion As Decimal?)
            Dim lProtocolDb As RndvPt = Session.Context.RndvPt.FindFast(Session.Context, aParentId, aParentVersion)

            ' Each .Value throws InvalidOperationException if the parent id, parent version,
            ' ProtocolRow or ConditionSet is Nothing.
            Dim lNewRelation As New RndvPtCs With {.PT = aParentId.Value,
                                                   .VERSION = aParentVersion.Value,
                                                   .PTROW = aNewConditionSet.ProtocolRow.Value,
                                                   .CS = aNewConditionSet.ConditionSet.Value,
                                                   .DESCRIPTION = aNewConditionSet.Description
                                                   }
            ' New rows are tagged as simple additions.
            lNewRelation.WHAT = What.DbWhatAddSimple.ToString()
            Session.Context.RndvPtCs.AddFast(Session.Context, lNewRelation)
        End Sub

        ''' <summary>
        ''' Actualiza la relacion entre un protocolo y un conjunto de condiciones
        ''' </summary>
        ''' <param name="aNewConditionSet">Conjunto de condiciones acualizado</param>
        ''' <param name="aOldConditionSet">Conjunto de condiciones con la información anterior</param>
        ''' <param name="aItemFromDb">Conjunto de condiciones con informacion anterior de la base de datos</param>
        Private Sub UpdateConditionSet(aNewConditionSet As ProtocolConditionSetDTO,
                                       aOldConditionSet As ProtocolConditionSetDTO,
                                       aItemFromDb As RndvPtCs)

            ' The comparer is built for the DTO type and is used to detect field-level changes.
            Dim lComparison As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ProtocolConditionSetDTO))
            Dim lOldConditionSetDto As New ProtocolConditionSetDTO

            ' The baseline is the caller's old DTO when one matched; otherwise it is the current
            ' database row mapped into a DTO.
            If aOldConditionSet IsNot Nothing Then
                lOldConditionSetDto = aOldConditionSet
            Else
                Common.CustomMapper.Map(aItemFromDb, lOldConditionSetDto)
            End If

            Dim lResult As ComparisonResult = lComparison.Compare(aNewConditionSet, lOldConditionSetDto)

            ' When the baseline equals the new DTO, no fields are written. Only the EF state check
            ' at the end of this method still runs.
            If lResult.Differences.Any Then
                ' lUpdatedItem starts from the stored values and is then passed to
                ' SetObjectDifferenceOnly with this comparison result. Its ProtocolRow afterwards
                ' decides the branch below.
                Dim lUpdatedItem As New ProtocolConditionSetDTO : Common.CustomMapper.Map(aItemFromDb, lUpdatedItem)

                lResult.SetObjectDifferenceOnly(lUpdatedItem)
                Dim lNewProtocolRow = lUpdatedItem.ProtocolRow
                ' PTROW is part of the key FindFast uses, so a row change is done as a remove plus
                ' an add rather than an edit in place. For example, stored PTROW 3 and updated
                ' PTROW 5 removes row 3 and adds a new entity with PTROW 5. lNewProtocolRow.Value
                ' throws if the row is Nothing.
                If lNewProtocolRow.Value <> aItemFromDb.PTROW Then

                    ' The key and description are copied first, and the updated DTO is then mapped
                    ' over them, so fields the DTO does not carry keep their stored values.
                    Dim lNewItemDB As New RndvPtCs With {.PTROW = aItemFromDb.PTROW,
                                                  .CS = aItemFromDb.CS,
                                                  .DESCRIPTION = aItemFromDb.DESCRIPTION,
                                                  .PT = aItemFromDb.PT,
                                                  .VERSION = aItemFromDb.VERSION}

                    ' Both the removed entity and its replacement are tagged as a row-id
                    ' modification.
                    aItemFromDb.WHAT = What.DbWhatModifyRowIdAndAux.ToString()
                    Session.Context.RndvPtCs.RemoveFast(Session.Context, aItemFromDb)


                    Common.CustomMapper.Map(lUpdatedItem, lNewItemDB)
                    lNewItemDB.WHAT = What.DbWhatModifyRowIdAndAux.ToString()
                    Session.Context.RndvPtCs.AddFast(Session.Context, lNewItemDB)

                Else
                    ' The row is unchanged, so the changes are mapped straight onto the tracked
                    ' entity.
                    Common.CustomMapper.Map(lUpdatedItem, aItemFromDb)
                End If
            End If

            ' The tag is set only when EF reports the entity as Modified. A row that was removed
            ' above, or whose values did not change, is left as it is.
            If Session.Context.Entry(aItemFromDb).State = EntityState.Modified Then
                aItemFromDb.WHAT = What.DbWhatModifyRowIdAndAux.ToString()
            End If

        End Sub

        Private Function GetProtocol(aProtocolId As Decimal?, aProtocolVersion As Decimal?) As RndvPt

            ' The lookup is keyed by protocol id and version.
            Dim lProtocolDb As RndvPt = Session.Context.RndvPt.FindFast(Session.Context, aProtocolId, aProtocolVersion)

            If lProtocolDb Is Nothing Then
                ' A missing protocol raises a BusinessException with the translated
                ' "ProtocolNotFound" message.
                Throw New BusinessException(String.Format(GetTranslatedException("ProtocolNotFound")))
            End If

            Return lProtocolDb

        End Function

    End Class
End Namespace
