' Reads and writes the wells of a plate type, and the method cells assigned to each well, through
' the session's context. GetFullRelations loads the plate type, maps each well and its cells to
' DTOs, and orders them by row. Update compares the new and old well lists and calls Save only
' when they differ. Save adds or updates each new well and then deletes the wells left in the old
' list, together with their cells. The old-well collection passed to Update is changed by Save,
' which removes every matched entry from it.
Imports NCalc
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.PlateType
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports KellermanSoftware.CompareNetObjects

Namespace PlateType
<Aspects.BusinessLayerTracingAspect>
Public Class PlateTypeWells
  Inherits BusinessObject
  Implements IPlateTypeWells

  Public Sub New(aSession As ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

  ''' <summary>
  ''' Throws a BusinessException through GetPlateType when the plate type is missing. The result is
  ''' an in-memory list wrapped as IQueryable, so further query operators run on objects, not on the
  ''' database.
  ''' </summary>
  Friend Function GetFullRelations(aPlateTypeId As Decimal?, aPlateTypeVersion As Decimal?) As IQueryable(Of PlateTypeWellDTO) Implements IPlateTypeWells.GetFullRelations
    Dim lPlateType = GetPlateType(aPlateTypeId, aPlateTypeVersion)

    Dim lPlateWells = New List(Of PlateTypeWellDTO)
    For Each lPlateWell In lPlateType.RndvPltWell
      Dim lPlateWellDto = New PlateTypeWellDTO()
      Call CustomMapper.Map(lPlateWell, lPlateWellDto)

      lPlateWellDto.AssignedCells = GetAssignedMethodCells(lPlateWell)

      lPlateWells.Add(lPlateWellDto)
    Next

    ' Enumerable.OrderBy is stable, so wells in the same row keep the order of the RndvPltWell
    ' collection.
    Return lPlateWells.OrderBy(Function(aX) aX.RowNumber).AsQueryable()
  End Function

  Friend Sub Update(aNewWells As List(Of PlateTypeWellDTO), aOldWells As List(Of PlateTypeWellDTO), aParentId As Decimal?, aParentVersion As Decimal?)
    ' Any difference anywhere in the lists starts a Save pass over every new well. Unchanged wells
    ' are filtered out again one by one in UpdateRow.
    Dim lDifferences = CompareObjectsUtils.GetObjectComparer().Compare(aNewWells, aOldWells).Differences
    Dim lHasUpdated As Boolean = lDifferences.Any
    If lHasUpdated Then
      Call Save(aNewWells, aOldWells, aParentId, aParentVersion)
    End If
  End Sub

#Region "MainOperations"


  Private Function GetPlateType(aPlateTypeId As Decimal?, aPlateTypeVersion As Decimal?) As RndvPlt
    Dim lPlateType As RndvPlt = Session.Context.RndvPlt.FindFast(Session.Context, aPlateTypeId, aPlateTypeVersion)
    If lPlateType Is Nothing Then Throw New BusinessException(GetTranslatedException("PlateTypeNotFound"))

    Return lPlateType
  End Function

  Private Sub Save(aNewWells As IEnumerable(Of PlateTypeWellDTO), aOldWells As ICollection(Of PlateTypeWellDTO), aParentId As Decimal?, aParentVersion As Decimal?)
    Dim lPlateType = GetPlateType(aParentId, aParentVersion)

    For Each lNewRow In aNewWells
      ' Old and new wells are matched on plate type id, version, row and column. The database
      ' lookup below uses the parent id and version instead of the DTO's own ids.
      Dim lOldRow = aOldWells.FirstOrDefault(Function(ax) ax.PlateTypeId.Equals(lNewRow.PlateTypeId) AndAlso ax.PlateTypeVersion.Equals(lNewRow.PlateTypeVersion) AndAlso ax.RowNumber.Equals(lNewRow.RowNumber) AndAlso ax.ColumnNumber.Equals(lNewRow.ColumnNumber))

      Dim lItemFromDb = Session.Context.RndvPltWell.FindFast(Session.Context, aParentId, aParentVersion, lNewRow.RowNumber, lNewRow.ColumnNumber)
      If lOldRow IsNot Nothing Then
        ' A matched old row is removed so that aOldWells ends up holding only wells that are
        ' absent from the new list. For example, with old (1,1),(1,2) and new (1,1),(2,1), (1,1)
        ' is matched, (2,1) is added if it is not in the database, and (1,2) is left over and
        ' deleted below.
        Call aOldWells.Remove(lOldRow)
      End If
      Call AddOrUpdate(lNewRow, lOldRow, lItemFromDb, aParentId, aParentVersion)
    Next

    ' The anonymous type only wraps the database lookup for each leftover old well. Leftover wells
    ' that are not found in the database are skipped.
    For Each lItemFromDatabase In aOldWells.Select(Function(lOldRow) New With {.lItemFromDatabase = Session.Context.RndvPltWell.FindFast(Session.Context, aParentId, aParentVersion, lOldRow.RowNumber, lOldRow.ColumnNumber)})
      If lItemFromDatabase.lItemFromDatabase IsNot Nothing Then
        ' The well's cells are removed first, so none of the deleted well's cells stays staged in
        ' the context.
        Call RemoveAssignedCells(lItemFromDatabase.lItemFromDatabase)
        Call Session.Context.RndvPltWell.Remove(lItemFromDatabase.lItemFromDatabase)
      End If
    Next
  End Sub

  Public Sub RemoveAssignedCells(aPlateWell As RndvPltWell)
    Dim lRndvPltMtCells As IEnumerable(Of RndvPltMtCells) = GetAssignedCellEntities(aPlateWell)
    For Each lPlateTypeMCell In lRndvPltMtCells
      Call Session.Context.RndvPltMtCells.Remove(lPlateTypeMCell)
    Next
  End Sub

  Private Sub AddOrUpdate(aNewRow As PlateTypeWellDTO, aOldRow As PlateTypeWellDTO, aItemFromDb As RndvPltWell, aParentId As Decimal?, aParentVersion As Decimal?)
    ' Whether a well is added or updated depends on whether it exists in the database, not on
    ' whether an old row matched. An existing well with no old row goes to UpdateRow with Nothing.
    If aItemFromDb Is Nothing Then
      Call AddWell(aNewRow, aParentId, aParentVersion)
    Else
      Call UpdateRow(aNewRow, aOldRow, aItemFromDb)
    End If
  End Sub

  Private Sub AddWell(aNewWell As PlateTypeWellDTO, aParentId As Decimal?, aParentVersion As Decimal?)
    Dim lNewRndvPltWell =
        New RndvPltWell() With {
            .PT = aParentId.Value,
            .VERSION = aParentVersion.Value,
            .X_COORDINATE = aNewWell.RowNumber,
            .Y_COORDINATE = aNewWell.ColumnNumber,
            .FIXED_POSITION = aNewWell.FixedPosition,
            .ST = New Decimal?(aNewWell.SampleTypeId),
            .IDENTIFICATION = New Decimal?(aNewWell.Identification),
            .WELL_TP = New Decimal?(aNewWell.WellType),
            .MT = New Decimal?(aNewWell.MethodDefinitionId),
            .MT_SEQ = aNewWell.MethodSequence}

    ' Sample type and method versions are always stored as -1 for a newly added well, whatever the
    ' DTO holds.
    lNewRndvPltWell.ST_VERSION = New Decimal?(-1)
    lNewRndvPltWell.MT_VERSION = New Decimal?(-1)

    ' The cells are staged before the well itself is added.
    Call AddAssignedCells(aNewWell, aParentId, aParentVersion)

    Call Session.Context.RndvPltWell.AddFast(Session.Context, lNewRndvPltWell)
  End Sub

  Private Sub AddAssignedCells(aNewWell As PlateTypeWellDTO, aParentId As Decimal?, aParentVersion As Decimal?)
    ' A null or empty cell list adds nothing.
    If aNewWell.AssignedCells Is Nothing OrElse aNewWell.AssignedCells.Count <= 0 Then Return
    For Each lCell In aNewWell.AssignedCells
      Dim lCellDb = New RndvPltMtCells() With {
          .PT = If(aParentId.HasValue, aParentId.Value, lCell.PlateTypeId),
          .VERSION = If(aParentVersion.HasValue, aParentVersion.Value, lCell.PlateTypeVersion),
          .X_COORDINATE = lCell.RowNumber,
          .Y_COORDINATE = lCell.ColumnNumber,
          .CELL = lCell.Cell
                    }
      Call Session.Context.RndvPltMtCells.AddFast(Session.Context, lCellDb)
    Next
  End Sub

  Private Sub UpdateRow(aNewRow As PlateTypeWellDTO, aOldRow As PlateTypeWellDTO, aItemFromDb As RndvPltWell)
    ' A Nothing old row counts as a difference, so the well is always updated in that case.
    Dim lDifferences = CompareObjectsUtils.GetObjectComparer(GetType(PlateTypeWellDTO)).Compare(aNewRow, aOldRow).Differences
    Dim lHasUpdated As Boolean = lDifferences.Any
    If lHasUpdated Then
      ' A missing old row is treated as having no cells, so every new cell is added.
      Call UpdateAssignedCells(aNewRow.AssignedCells, If(aOldRow IsNot Nothing, aOldRow.AssignedCells, New List(Of PlateTypeWellCellDTO)))
      Call CustomMapper.Map(aNewRow, aItemFromDb)
    End If
  End Sub

  Private Sub UpdateAssignedCells(aNewCells As IEnumerable(Of PlateTypeWellCellDTO), aOldCells As IEnumerable(Of PlateTypeWellCellDTO))
    ' The working copy lets matched cells be dropped while aOldCells itself is searched unchanged.
    Dim lRemainingOldCells = aOldCells.ToList()
    For Each lNewCell In aNewCells
      ' Cells are matched on all five key fields. A cell whose Cell value changes is therefore
      ' handled as one addition plus one removal.
      Dim lOldCell = aOldCells.Where(Function(x) x.PlateTypeId = lNewCell.PlateTypeId _
                                            AndAlso x.PlateTypeVersion = lNewCell.PlateTypeVersion _
                                            AndAlso x.RowNumber = lNewCell.RowNumber _
                                            AndAlso x.ColumnNumber = lNewCell.ColumnNumber _
                                            AndAlso x.Cell = lNewCell.Cell).FirstOrDefault()
      If lOldCell Is Nothing Then
        Dim lCell As New RndvPltMtCells
        Call CustomMapper.Map(lNewCell, lCell)
        Call Session.Context.RndvPltMtCells.AddFast(Session.Context, lCell)
      Else
        lRemainingOldCells.Remove(lOldCell)
      End If
    Next

    ' Each cell here had no new counterpart. It is mapped to an entity only to get its key
    ' columns.
    For Each lOldCell In lRemainingOldCells
      Dim lCell As New RndvPltMtCells
      Call CustomMapper.Map(lOldCell, lCell)
      ' The set is searched by the full key so that the instance removed is the one the context
      ' knows about, not the freshly mapped copy.
      Dim lTrackedCell = Session.Context.RndvPltMtCells.FirstOrDefault(Function(x) x.PT = lCell.PT AndAlso
                                                                                   x.VERSION = lCell.VERSION AndAlso
                                                                                   x.X_COORDINATE = lCell.X_COORDINATE AndAlso
                                                                                   x.Y_COORDINATE = lCell.Y_COORDINATE AndAlso
                                                                                   x.CELL = lCell.CELL)
      ' A cell that cannot be found is skipped without error.
      If lTrackedCell IsNot Nothing Then
        Call Session.Context.RndvPltMtCells.Remove(lTrackedCell)
      End If
    Next
  End Sub

  Private Function GetAssignedMethodCells(aPlateTypeWell As RndvPltWell) As IEnumerable(Of PlateTypeWellCellDTO)
    Dim lRndvPltMtCells As IEnumerable(Of RndvPltMtCells) = GetAssignedCellEntities(aPlateTypeWell)
    Dim lPlateTypeMCells As IEnumerable(Of PlateTypeWellCellDTO) = GetAssignedMethodCellsDtos(lRndvPltMtCells)

    Return lPlateTypeMCells
  End Function

  ''' <summary>
  ''' The navigation collection is used when it is loaded. Otherwise the cells are queried by the
  ''' well's plate type, version and coordinates.
  ''' </summary>
  Private Function GetAssignedCellEntities(aPlateTypeWell As RndvPltWell) As IEnumerable(Of RndvPltMtCells)
    Dim lRndvPltMtCells As IEnumerable(Of RndvPltMtCells)
    If aPlateTypeWell.RndvPltMtCells IsNot Nothing Then
      ' The list snapshot lets RemoveAssignedCells remove entities while looping, without
      ' enumerating a collection that the removal may change.
      lRndvPltMtCells = aPlateTypeWell.RndvPltMtCells.ToList()
    Else
      lRndvPltMtCells = Session.Context.RndvPltMtCells.
        Where(Function(x) x.PT = aPlateTypeWell.PT AndAlso
                          x.VERSION = aPlateTypeWell.VERSION AndAlso
                          x.X_COORDINATE = aPlateTypeWell.X_COORDINATE AndAlso
                          x.Y_COORDINATE = aPlateTypeWell.Y_COORDINATE).ToList
    End If

    Return lRndvPltMtCells
  End Function

  ''' <summary>
  ''' Each cell entity is mapped to a new DTO in the same order.
  ''' </summary>
  Private Function GetAssignedMethodCellsDtos(lRndvPltMtCells As IEnumerable(Of RndvPltMtCells)) As List(Of PlateTypeWellCellDTO)
    Dim lDtoList = New List(Of PlateTypeWellCellDTO)
    For Each lRndvPltMtCell In lRndvPltMtCells
      Dim lDtoItem = New PlateTypeWellCellDTO()
      Call CustomMapper.Map(lRndvPltMtCell, lDtoItem)
      lDtoList.Add(lDtoItem)
    Next
    Return lDtoList
  End Function


#End Region

End Class
End Namespace
