' Saves a parent record's list of measurement ranges, one row per component, by comparing the
' edited list with the previous one and turning the differences into adds, updates and deletes on
' a generic Entity Framework set. UpdateMeasurementRanges is the entry point. Save first checks
' the names and swaps temporary negative component IDs for existing or newly numbered ones. It
' then matches new entries to old ones by component name and deletes the old entries left
' unmatched. The derived class supplies the WHAT code and audit description for each touched row,
' and it receives the temporary-to-real ID mapping through OnComponentIdsGenerated.
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports KellermanSoftware.CompareNetObjects
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.History
Imports RnD.Common.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace MeasurementRanges
  ''' <summary>
  ''' A stored row is keyed by the parent's primary key values followed by the component ID, and
  ''' TEntity is the parent that supplies those values.
  ''' </summary>
  Public MustInherit Class MeasurementRangesBase(Of TMeasurementRangesEntityType As {Class, IAuditable, IEntity, New},
                                                     TEntity As IEntity)

    Inherits BusinessObject

    Private MeasurementRangesDBSet As DbSet(Of TMeasurementRangesEntityType)

    Friend Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
      MyBase.New(aSession)


      ' The set is resolved once from the session's context, so every find, add and remove in this
      ' class goes through that same context.
      MeasurementRangesDBSet = Session.Context.Set(Of TMeasurementRangesEntityType)()
    End Sub

    ''' <summary>
    ''' Runs after each negative ID has been replaced, with a map from temporary to real ID such as
    ''' {-1: 42}; it is skipped when no ID was negative and does nothing unless overridden.
    ''' </summary>
    Protected Overridable Sub OnComponentIdsGenerated(aIdsMapping As Dictionary(Of Decimal, Decimal))

    End Sub

#Region "Audit"

    ''' <summary>The WHAT codes each kind of measurement range writes for a changed, new or removed row.</summary>
    Protected MustOverride Function GetUpdatedState() As String
    Protected MustOverride Function GetAddedState() As String
    Protected MustOverride Function GetDeletedState() As String

    ''' <summary>Prepares the row so its audit description can name the range's component.</summary>
    Protected MustOverride Sub SetWatDescription(aEntity As IAuditable, aMeasurementRangesDTO As ComponentDTO)

#End Region

#Region "Get"


#End Region

#Region "Update"

    Friend Function UpdateMeasurementRanges(aNewMeasurementRanges As List(Of MeasurementRangesDTO),
                                         aOldMeasurementRanges As List(Of MeasurementRangesDTO),
                                         aParentInstance As TEntity) As Boolean

      ' With no difference between the lists the method returns False and leaves both the context
      ' and the old list untouched.
      Dim lHasChanges As Boolean =
          CompareObjectsUtils.GetObjectComparer().Compare(aNewMeasurementRanges,
                                                          aOldMeasurementRanges).Differences.Any

      If Not lHasChanges Then
        Return False
      End If

      Save(aNewMeasurementRanges, aOldMeasurementRanges, aParentInstance)

      Return True
    End Function

    Private Sub Save(aNewMeasurementRanges As List(Of MeasurementRangesDTO),
                     aOldMeasurementRanges As List(Of MeasurementRangesDTO),
                     aParentInstance As TEntity)

      ' Must run before the matching below, because the database lookups use component IDs and
      ' negative ones have not been replaced yet.
      EnsureElementsHaveId(aNewMeasurementRanges)

      For Each lNewMeasurementRange In aNewMeasurementRanges
        Dim lOldMeasurementRange As MeasurementRangesDTO =
            aOldMeasurementRanges.FirstOrDefault(Function(x) String.Equals(x.ComponentName, lNewMeasurementRange.ComponentName, StringComparison.OrdinalIgnoreCase))

        Dim lAssumptionValueFromDb As TMeasurementRangesEntityType =
            GetMeasurementRangeEntity(aParentInstance, lNewMeasurementRange)

        ' Removing the matched entry leaves only vanished components in the old list for the
        ' deletion loop, so the caller's list is changed.
        If lOldMeasurementRange IsNot Nothing Then
          aOldMeasurementRanges.Remove(lOldMeasurementRange)
        End If

        AddOrUpdate(lNewMeasurementRange, lOldMeasurementRange, lAssumptionValueFromDb, aParentInstance)
      Next

      ' An old component with no row in the database is skipped without error.
      For Each lMeasurementRange In aOldMeasurementRanges
        Dim lMeasurementRangeFromDb As TMeasurementRangesEntityType = GetMeasurementRangeEntity(aParentInstance, lMeasurementRange)

        If lMeasurementRangeFromDb IsNot Nothing Then
          lMeasurementRangeFromDb.WHAT = GetDeletedState()
          SetWatDescription(lMeasurementRangeFromDb, lMeasurementRange)
          MeasurementRangesDBSet.RemoveFast(Session.Context, lMeasurementRangeFromDb)
        End If
      Next

    End Sub

    Private Sub AddOrUpdate(aNewMeasurementRange As MeasurementRangesDTO,
                            aOldMeasurementRange As MeasurementRangesDTO,
                            aItemFromDb As TMeasurementRangesEntityType,
                            aEntity As TEntity)

      ' Whether the row exists in the database, not whether an old DTO was matched, decides
      ' between insert and update.
      If aItemFromDb Is Nothing Then
        AddInstance(aNewMeasurementRange, aEntity)
      Else
        UpdateInstance(aNewMeasurementRange, aOldMeasurementRange, aItemFromDb)
      End If


    End Sub

    Private Sub AddInstance(aMeasurementRange As MeasurementRangesDTO, aParentInstance As TEntity)
      Dim lNewMeasurementRangeEntity As TMeasurementRangesEntityType = New TMeasurementRangesEntityType()

      CustomMapper.Map(aMeasurementRange, lNewMeasurementRangeEntity)

      ' Copies the parent's key values onto the new row so it is linked to that parent.
      MapEntityKeys(lNewMeasurementRangeEntity, aParentInstance)
      lNewMeasurementRangeEntity.WHAT = GetAddedState()

      SetWatDescription(lNewMeasurementRangeEntity, aMeasurementRange)
      MeasurementRangesDBSet.AddFast(Session.Context, lNewMeasurementRangeEntity)

    End Sub

    Private Sub UpdateInstance(aNewMeasurementRange As MeasurementRangesDTO,
                               aOldMeasurementRange As MeasurementRangesDTO,
                               aEntityFromDb As TMeasurementRangesEntityType)

      Dim lNewAssumptionDto As ComparisonResult

      Dim lObjectComparer =
        CompareObjectsUtils.GetObjectComparer()

      Dim lOldAssumptionDto As New MeasurementRangesDTO()

      ' The comparison baseline is the matched old DTO, or, when none matched by name, the current
      ' database row mapped to a DTO.
      If aOldMeasurementRange IsNot Nothing Then
        lOldAssumptionDto = aOldMeasurementRange
      Else
        CustomMapper.Map(aEntityFromDb, lOldAssumptionDto)
      End If

      lNewAssumptionDto =
          lObjectComparer.Compare(aNewMeasurementRange, lOldAssumptionDto)

      ' The differences are applied to a DTO copied from the database row, and that DTO is mapped
      ' back, so the row is never overwritten by the new DTO directly.
      If lNewAssumptionDto.Differences.Any Then
        Dim lOriginalNormBoundariesDto As New MeasurementRangesDTO()
        CustomMapper.Map(aEntityFromDb, lOriginalNormBoundariesDto)
        lNewAssumptionDto.SetObjectDifferenceOnly(lOriginalNormBoundariesDto)
        CustomMapper.Map(lOriginalNormBoundariesDto, aEntityFromDb)
      End If

      ' The updated code is written even when the comparison found no difference.
      aEntityFromDb.WHAT = GetUpdatedState()
    End Sub

    Private Sub EnsureElementsHaveId(aMeasurementRanges As List(Of MeasurementRangesDTO))
      CheckForConstraints(aMeasurementRanges)

      ' An ID below zero marks a component not yet numbered. Names are upper-cased to match the
      ' upper-cased SHORT_DESC in the query.
      Dim lMeasurementRangesWithNoId =
        (From x In aMeasurementRanges
         Where x.ID.Value < 0
         Select x.ComponentName.ToUpper()).ToList()

      If lMeasurementRangesWithNoId.Count > 0 Then
        ' One output parameter is reused for every sequence call, and its value is read right
        ' after each call.
        Dim lOutputParameter As New ObjectParameter("anSeq", GetType(Decimal))
        Dim lTableName = GetType(RndvCp).Name

        Dim lMeasurementRangeMappings As Dictionary(Of Decimal, Decimal) = New Dictionary(Of Decimal, Decimal)()

        Dim lExistingComponents As List(Of ComponentDTO) =
          (From x In Session.Context.RndvCp.Where(Function(x) lMeasurementRangesWithNoId.Contains(x.SHORT_DESC.ToUpper()))
           Select New ComponentDTO() With {
             .ID = x.CP,
             .ComponentName = x.SHORT_DESC}).ToList()

        ' Example: a range named "Fat" with ID -1 and a stored component "FAT" with CP 42 gets ID
        ' 42 and adds {-1: 42} to the mapping. With no stored match it gets the next sequence
        ' value and a new component row.
        For Each lMeasurementRange In (From x In aMeasurementRanges Where x.ID.Value < 0)
          ' SingleOrDefault throws if more than one stored component has the same name apart from
          ' case.
          Dim lExistingComponent = (From x In lExistingComponents
                                    Where lMeasurementRange.ComponentName.Equals(x.ComponentName,
                                                                                 StringComparison.OrdinalIgnoreCase)).
                                    SingleOrDefault()
          Dim lTempComponentId = lMeasurementRange.ID.Value
          If Not lExistingComponent Is Nothing Then
            lMeasurementRange.ID = lExistingComponent.ID
          Else
            Session.Context.RndprGetSeqNextValue(lTableName, lOutputParameter)
            lMeasurementRange.ID = Convert.ToDecimal(lOutputParameter.Value, System.Globalization.CultureInfo.InvariantCulture)
            Session.Context.RndvCp.AddFast(Session.Context, New RndvCp() With {
                                                                        .CP = lMeasurementRange.ID.Value,
                                                                        .SHORT_DESC = lMeasurementRange.ComponentName})
          End If

          ' Dictionary.Add throws if two ranges carry the same temporary ID.
          lMeasurementRangeMappings.Add(lTempComponentId, lMeasurementRange.ID.Value)
        Next

        OnComponentIdsGenerated(lMeasurementRangeMappings)
      End If
    End Sub

    Private Function GetMeasurementRangeEntity(aParentInstance As TEntity,
                                               aComponent As ComponentDTO) As TMeasurementRangesEntityType

      Dim lPrimaryKeyValues As New List(Of Object)
      ' The parent's key values come first and the component ID last, matching the order of the
      ' row's composite key; for example, parent 7 and component 42 give the key [7, 42].
      lPrimaryKeyValues.AddRange(aParentInstance.GetPrimaryIds())
      lPrimaryKeyValues.Add(aComponent.ID.Value)

      Return MeasurementRangesDBSet.FindFast(Session.Context, lPrimaryKeyValues.ToArray())
    End Function

    Private Shared Sub CheckForConstraints(aMeasurementRanges As List(Of MeasurementRangesDTO))
      ' Uniqueness is case-insensitive, so "Fat" and "FAT" in one list count as a duplicate and
      ' throw.
      If (From x In aMeasurementRanges
          Select x.ComponentName).Distinct(StringComparer.OrdinalIgnoreCase).
          ToList.Count <> aMeasurementRanges.Count Then
        Throw New BusinessException("Component name must be unique")
      End If
      ' Names that are empty or only whitespace are rejected.
      If (From x In aMeasurementRanges
          Where String.IsNullOrWhiteSpace(x.ComponentName)
          Select x).Any Then
        Throw New BusinessException("Component name must have a value")
      End If
    End Sub

    Private Shared Sub MapEntityKeys(ByRef aEntity As TMeasurementRangesEntityType,
                                     aParentInstance As TEntity)

      ' Each parent key is copied by reflection onto the row property with the same name, so the
      ' row type must have a property for every parent key name.
      For Each lKey In aParentInstance.GetPrimaryKey
        aEntity.GetType().GetProperty(lKey.Name).SetValue(aEntity, lKey.Value)
      Next
    End Sub

#End Region

  End Class
End Namespace
