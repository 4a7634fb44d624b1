' Reads and edits the child sample type relations of one parent sample type, stored as RndvStSt
' rows in the session context. GetFullRelations turns each relation into a DTO that carries the
' child's descriptions. Update assigns sequences and positions to the edited list and compares it
' with the old list. Only when they differ does it call Save, which pairs each new DTO with an old
' DTO and a database row and sends it through AddOrUpdate to AddSampleType or UpdateSampleType.
' Old items left unmatched are deleted, and adds, updates and deletes each record an audit
' description.
Imports System.Linq.Expressions
Imports System.Data.Entity
Imports PostSharp.Patterns.Diagnostics
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF.ExtensionMethods
Imports NodaTime
Imports PostSharp.Patterns.Threading
Imports RnD.BusinessLayer.EF.Utilities
Imports Ninject.Infrastructure.Language

Namespace SampleType
  ''' <summary>
  ''' Every read and write goes through the context of the session handed to the constructor, so all
  ''' staged changes share that context.
  ''' </summary>
  Public Class SampleTypeSubSamples : Inherits SessionObject : Implements ISampleTypeSubSamples

    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
      MyBase.new(aSession)
    End Sub

    <Log>
    Friend Function GetFullRelations(ByVal aSampleTypeId As Decimal?, ByVal aSampleTypeVersion As Decimal?) As IQueryable(Of SampleTypeSampleTypeFullDTO) Implements ISampleTypeSubSamples.GetFullRelations
      ' Loads the parent by id and version; its ChildSampleTemplates collection supplies the
      ' relation rows that are returned.
      Dim lParent = Me.Session.Context.RndvSt.FindFast(Me.Session.Context, aSampleTypeId, aSampleTypeVersion)

      Dim lList As New List(Of SampleTypeSampleTypeFullDTO)
      For Each bChild In lParent.ChildSampleTemplates
        Dim lFullDto As New SampleTypeSampleTypeFullDTO

        CustomMapper.Map(bChild, lFullDto)

        ' Resolves the child sample type the relation points to; the True argument is passed on to
        ' NavigableRndvStSt as it stands.
        Dim bChildInherited = New NavigableRndvStSt(Me.Session, bChild, True).RndvStChild

        If bChildInherited Is Nothing Then
          ' Fallback when no child is resolved: takes the first RndvSt with the child's ST,
          ' whatever its version, and sets only the short description.
          Dim lChildItem = Me.Session.Context.RndvSt.
                                               FirstOrDefault(Function(x) x.ST = bChild.ST_CHILD)

          If lChildItem IsNot Nothing Then
            lFullDto.ShortDescription = lChildItem.SHORT_DESC
          Else
            ' A relation whose child sample type cannot be found at all is left out of the result.
            Continue For
          End If
        Else
          lFullDto.Description = bChildInherited.DESCRIPTION
          lFullDto.ShortDescription = bChildInherited.SHORT_DESC
        End If

        ' A child version of -1 is the marker for "use current version", e.g. -1 gives True and 3
        ' gives False; Save turns the flag back into -1.
        lFullDto.UseCurrentVersion = (lFullDto.ST_Child_Version = -1)

        lList.Add(lFullDto)
      Next

      ' The list is sorted by Position in memory, so the IQueryable returned queries that list and
      ' not the database.
      Return (From x In lList Order By x.Position).AsQueryable
    End Function

    ''' <summary>
    ''' The sequence calculator steps change the items of aNewSampleTypes in place before the
    ''' comparison, so assigned sequences and positions count as differences.
    ''' </summary>
    <Update>
    Friend Sub Update(ByVal aNewSampleTypes As List(Of SampleTypeSampleTypeFullDTO),
                      ByVal aOldSampleTypes As List(Of SampleTypeSampleTypeFullDTO),
                      ByVal aParentId As Decimal?,
                      ByVal aParentVersion As Decimal?)

      'assign sequences and positions to the newly added items
      SequenceCalculator.AssignSequenceToNewItems(aNewSampleTypes.ToEnumerable)
      'assign positions (position = sequence) to the new items 
      SequenceCalculator.AssignPositionToNewItems(aNewSampleTypes.ToEnumerable)
      'verify if any existing items got duplicated sequences or positions and fix them to keep their order in the collection
      SequenceCalculator.VerifyAndUpdatePositions(aNewSampleTypes.ToEnumerable, True)

      'verify if an update is needed
      Dim iDifferences = CompareObjectsUtils.GetObjectComparer().Compare(aNewSampleTypes, aOldSampleTypes).Differences
      If iDifferences.Any Then
        ' Save removes matched items from aOldSampleTypes, so the caller's old list is changed
        ' after this call.
        Save(aNewSampleTypes,
           aOldSampleTypes,
           aParentId,
           aParentVersion)
      End If
    End Sub

    ''' <summary>
    ''' Adds one row per DTO with VERSION forced to the parent version, which must have a value;
    ''' unlike AddSampleType, no defaults or audit description are applied here.
    ''' </summary>
    <Insert>
    Friend Sub InsertSampleTypes(ByVal aSampleTypes As List(Of SampleTypeSampleTypeFullDTO),
                            ByVal aParentVersion As Decimal?)

      'add the new items
      For Each lChild In aSampleTypes
        Dim lNewChild = New RndvStSt()
        CustomMapper.Map(lChild, lNewChild)

        lNewChild.VERSION = aParentVersion.Value

        Me.Session.Context.RndvStSt.AddFast(Me.Session.Context, lNewChild)
      Next
    End Sub

    Private Sub Save(ByVal aNewSampleTypes As IEnumerable(Of SampleTypeSampleTypeFullDTO),
                     aOldSampleTypes As ICollection(Of SampleTypeSampleTypeFullDTO),
                     aParentId As Decimal?,
                     aParentVersion As Decimal?)

      'update existing items
      For Each lChild In aNewSampleTypes
        'if use current version is checked => clear this value
        If lChild.UseCurrentVersion AndAlso lChild.ST_Child_Version <> -1 Then
          ' Keeps the -1 convention used by GetFullRelations when the flag is set but a concrete
          ' version was chosen.
          lChild.ST_Child_Version = -1
        End If

        ' An old item matches only when ST, Version, ST_Child and Sequence are all equal, and all
        ' four must have values on both sides. E.g. a child whose sequence moved from 2 to 3
        ' matches nothing, so its old entry with sequence 2 stays in the old list and is later
        ' deleted.
        Dim lOldSampleType = aOldSampleTypes.FirstOrDefault(Function(aX) aX.ST.Value = lChild.ST.Value AndAlso
                                                                         aX.Version.Value = lChild.Version.Value AndAlso
                                                                         aX.ST_Child.Value = lChild.ST_Child.Value AndAlso
                                                                         aX.Sequence.Value = lChild.Sequence.Value)

        ' The database row is looked up by the parent id and version passed in, not by the DTO's
        ' own ST and Version.
        Dim lItemFromDatabase = Me.Session.Context.RndvStSt.FindFast(Me.Session.Context, aParentId, aParentVersion, lChild.ST_Child, lChild.Sequence)

        ' Every old item matched here is removed, so the items left over after the loop are
        ' exactly the ones with no new counterpart.
        If lOldSampleType IsNot Nothing Then
          'remove old item from the list of old items
          'so we will know which items to delete at the end
          aOldSampleTypes.Remove(lOldSampleType)
        End If

        ' The old DTO may be Nothing; AddOrUpdate decides between add and update from the database
        ' row alone.
        AddOrUpdate(lChild,
                             lOldSampleType,
                             lItemFromDatabase,
                             aParentId,
                             aParentVersion)
      Next

      'delete old items
      For Each lChild In aOldSampleTypes.Select(Function(aY) New With {.lItemFromDatabase = Me.Session.Context.RndvStSt.FindFast(Me.Session.Context, aParentId, aParentVersion, aY.ST_Child, aY.Sequence)})
        ' An old item with no database row is skipped. Otherwise the row gets the delete WHAT and
        ' an audit description with the child's short description before it is removed.
        If lChild.lItemFromDatabase IsNot Nothing Then

          lChild.lItemFromDatabase.WHAT = Enums.What.DeleteSampleTemplateParameter.ToString
          Dim bChildInherited As RndvSt = New NavigableRndvStSt(Me.Session, lChild.lItemFromDatabase, True).RndvStChild
          Dim lChildItem As String
          If bChildInherited Is Nothing Then
            Dim lChildItemObject = Me.Session.Context.RndvSt.FirstOrDefault(Function(x) x.ST = lChild.lItemFromDatabase.ST_CHILD)
            If lChildItemObject Is Nothing Then
              Continue For  'This shouldn't occur
            Else
              lChildItem = lChildItemObject.SHORT_DESC
            End If
          Else
            ' The short description comes from the resolved child, or else from the first RndvSt
            ' with the same ST, as in GetFullRelations.
            lChildItem = bChildInherited.SHORT_DESC
          End If
          Dim lChangeDescriptions As New Dictionary(Of String, Object)
          lChangeDescriptions.Add("ST_CHILD_SHORT_DESC", lChildItem)
          lChild.lItemFromDatabase.SetAuditWhatDescription(lChild.lItemFromDatabase.WHAT, Me.Session, Nothing, lChangeDescriptions)

          ' The audit description is set before Remove, so it is written on the row while it is
          ' still tracked.
          Me.Session.Context.RndvStSt.Remove(lChild.lItemFromDatabase)
        End If
      Next
    End Sub

    Private Sub AddOrUpdate(ByVal aNewSampleType As SampleTypeSampleTypeFullDTO,
                            ByVal aOldSampleType As SampleTypeSampleTypeFullDTO,
                            ByVal aItemFromDb As RndvStSt,
                            ByVal aParentId As Decimal?,
                            ByVal aParentVersion As Decimal?)
      ' A DTO whose database row is missing is added even if an old DTO matched it.
      If aItemFromDb Is Nothing Then
        'add
        AddSampleType(aNewSampleType, aParentId, aParentVersion)
      Else
        'update
        UpdateSampleType(aNewSampleType, aOldSampleType, aItemFromDb)
      End If
    End Sub

    Private Sub AddSampleType(ByVal aNewSampleType As SampleTypeSampleTypeFullDTO,
                              ByVal aParentId As Decimal?,
                              ByVal aParentVersion As Decimal?)

      ' A Nothing DTO adds nothing.
      If aNewSampleType IsNot Nothing Then
        ' Fills in defaults for unset values: Undefined frequency type becomes Always, NotSet
        ' inheritance becomes NotSpecified, Undefined invert becomes False, and no planned count
        ' becomes 1. CountBased always forces FREQ_UNIT to "sc". ST_Child, ST_Child_Version and
        ' Sequence must have values.
        Dim lNewChild As RndvStSt = New RndvStSt With {
            .DELAY = aNewSampleType.Delay,
            .DELAY_UNIT = aNewSampleType.DelayUnit,
            .FREQ_TP = If(aNewSampleType.FrequencyType = Enums.FrequencyType.Undefined, Enums.FrequencyType.Always, aNewSampleType.FrequencyType),
            .FREQ_UNIT = If(aNewSampleType.FrequencyType = Enums.FrequencyType.CountBased, "sc", aNewSampleType.FrequencyUnit),
            .FREQ_VAL = aNewSampleType.FrequencyValue,
            .INHERIT_AU = If(aNewSampleType.InheritAttributes = ThreeState.NotSet, ThreeState.NotSpecified, aNewSampleType.InheritAttributes),
            .INVERT_FREQ = If(aNewSampleType.InvertFrequency = NullableBool.Undefined, NullableBool.False, aNewSampleType.InvertFrequency),
            .LAST_CNT = aNewSampleType.LastCount,
            .LAST_SCHED = aNewSampleType.LastScheduled,
            .LAST_VAL = aNewSampleType.LastValue,
            .NR_PLANNED_ST = If(aNewSampleType.NumberOfPlannedSamples, 1),
            .ST = aParentId.Value,
            .ST_CHILD = aNewSampleType.ST_Child.Value,
            .ST_CHILD_VERSION = aNewSampleType.ST_Child_Version.Value,
            .SEQ = aNewSampleType.Sequence.Value,
            .VERSION = aParentVersion.Value,
            .POSITION = aNewSampleType.Position
          }

        ' The audit description carries the child's short description taken from the DTO.
        lNewChild.WHAT = Enums.What.AddSampleTemplateParameter.ToString
        Dim lChangeDescriptions As New Dictionary(Of String, Object)
        lChangeDescriptions.Add("ST_CHILD_SHORT_DESC", aNewSampleType.ShortDescription)
        lNewChild.SetAuditWhatDescription(lNewChild.WHAT, Me.Session, Nothing, lChangeDescriptions)

        Me.Session.Context.RndvStSt.AddFast(Me.Session.Context, lNewChild)
      End If
    End Sub

    Private Sub UpdateSampleType(ByVal aNewSampleType As SampleTypeSampleTypeFullDTO,
                                 ByVal aOldSampleType As SampleTypeSampleTypeFullDTO,
                                 ByVal aItemFromDb As RndvStSt)

      'check to see what change and save the difference between old and new
      Dim lObjectComparer = CompareObjectsUtils.GetObjectComparer(GetType(SampleTypeSampleTypeFullDTO))

      ' The comparison baseline is the matched old DTO when there is one, and otherwise the
      ' current database row mapped to a DTO.
      Dim lOldObject = New SampleTypeSampleTypeFullDTO
      If aOldSampleType IsNot Nothing Then
        lOldObject = aOldSampleType
      Else
        CustomMapper.Map(aItemFromDb, lOldObject)
      End If

      'calculate differences
      Dim lResult = lObjectComparer.Compare(aNewSampleType, lOldObject)
      If lResult.Differences.Any Then
        ' Starts from the database row as a DTO and applies the comparison result to it. Values
        ' the user did not change therefore keep their stored state.
        Dim lDifferenceAfterSaving = New SampleTypeSampleTypeFullDTO
        CustomMapper.Map(aItemFromDb, lDifferenceAfterSaving)


        lResult.SetObjectDifferenceOnly(lDifferenceAfterSaving)
        ' InheritAttributes is always taken from the new DTO, with NotSet turned into NotSpecified
        ' as in AddSampleType.
        lDifferenceAfterSaving.InheritAttributes = If(aNewSampleType.InheritAttributes = ThreeState.NotSet, ThreeState.NotSpecified, aNewSampleType.InheritAttributes)

        Dim lSequence As Decimal? = lDifferenceAfterSaving.Sequence
        ' Sequence is one of the values rows are looked up by in FindFast, so a changed sequence
        ' replaces the row. The row is copied, the original removed, the changes mapped onto the
        ' copy, and the copy added.
        If lSequence.Value <> aItemFromDb.SEQ Then
          'if it's the case, add new item, than delete the original one
          Dim lNewItem As New RndvStSt
          AutoMapper.Mapper.Map(aItemFromDb, lNewItem)

          Me.Session.Context.RndvStSt.RemoveFast(Me.Session.Context, aItemFromDb)

          CustomMapper.Map(lDifferenceAfterSaving, lNewItem)
          ' Count based frequency forces the unit to "sc", the same rule AddSampleType applies.
          lNewItem.FREQ_UNIT = If(lNewItem.FREQ_TP = Enums.FrequencyType.CountBased, "sc", lNewItem.FREQ_UNIT)

          Me.Session.Context.RndvStSt.AddFast(Me.Session.Context, lNewItem)
        Else
          'update the original one
          CustomMapper.Map(lDifferenceAfterSaving, aItemFromDb)
          aItemFromDb.FREQ_UNIT = If(aItemFromDb.FREQ_TP = Enums.FrequencyType.CountBased, "sc", aItemFromDb.FREQ_UNIT)
        End If
        aItemFromDb.WHAT = Enums.What.UpdateSampleTemplateParameter.ToString
        Dim lChildItem As String
        ' Resolves the child for the audit text. If neither this nor the fallback lookup finds
        ' one, the description added below is Nothing.
        Dim bChildInherited As RndvSt = New NavigableRndvStSt(Me.Session, aItemFromDb, True).RndvStChild

        If bChildInherited Is Nothing Then
          Dim lChildItemObject = Me.Session.Context.RndvSt.FirstOrDefault(Function(x) x.ST = aItemFromDb.ST_CHILD)
          If lChildItemObject IsNot Nothing Then
            lChildItem = lChildItemObject.SHORT_DESC
          End If
        Else
          lChildItem = bChildInherited.SHORT_DESC
        End If

        Dim lChangeDescriptions As New Dictionary(Of String, Object)
        lChangeDescriptions.Add("ST_CHILD_SHORT_DESC", lChildItem)
        ' The audit WHAT and description are set on aItemFromDb in both branches.
        aItemFromDb.SetAuditWhatDescription(aItemFromDb.WHAT, Me.Session, Nothing, lChangeDescriptions)
        'set updated values from UI
        CType(Me.Session.Context, DbContext).Entry(aItemFromDb).CurrentValues.SetValues(aItemFromDb)
      End If

    End Sub


  End Class
End Namespace
