' Reads and writes the links between a parameter definition (RndvPr, keyed by id and version) and
' method definitions (RndvMt), which are stored as RndvPrMt rows. The read methods walk the
' parent's RndvPrMt collection, resolve each linked method through NavigableRndvPrMt, and map the
' results into DTOs. Update first normalises sequences and positions on the new list, then
' compares it with the old list, and calls Save only when they differ. Save pairs each new DTO
' with an old DTO and a database row, adds or updates it, and then deletes whatever old links are
' left. Attribute work goes to one lazily created ParameterDefinitionMethodDefinitionAttributes
' instance, and the write paths set a What code before attaching an audit description.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports Ninject.Infrastructure.Language

Namespace ParameterDefinition
    ''' <summary>
    ''' Built only from inside the assembly. Every query goes through Session.Context, so all
    ''' methods on one instance share that context's change tracking and staged changes.
    ''' </summary>
    Public Class ParameterDefinitionMethodDefinitions
        Inherits Base.BusinessObject
        Implements IParameterDefinitionMethodDefinitions

        ''' <summary>
        ''' Backing field for the Attributes property. It stays Nothing until that property is first
        ''' read.
        ''' </summary>
        Private mParameterDefinitionMethodDefinitionAttributes As ParameterDefinitionMethodDefinitionAttributes
        ''' <summary>
        ''' Shared by all instances. Only GetFullRelations writes to it, to warn when a link's
        ''' method cannot be found at all.
        ''' </summary>
        Private Shared Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(ParameterDefinitionMethodDefinitions))

        Friend Sub New(ByVal aSession As Interfaces.ISession(Of RndConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Loads the parameter definition by id and version and throws InconsistencyException when
        ''' it is absent. For each link it then maps the resolved method into a
        ''' MethodDefinitionFullDTO. The result follows the order of the navigation collection, and
        ''' a definition with no links gives an empty list.
        ''' </summary>
        Friend Function GetFull(ByVal aParameterDefinitionId As Decimal, ByVal aParameterDefinitionVersion As Decimal) As IEnumerable(Of MethodDefinitionFullDTO) Implements Global.RnD.BusinessLayer.Interfaces.IParameterDefinitionMethodDefinitions.GetFull
            Dim lMethodDefinitions As IEnumerable(Of MethodDefinitionFullDTO)
            Dim lParameterDefinitionMethodDefinitions As List(Of MethodDefinitionFullDTO)
            Dim lParameterDefinition As RndvPr
            Dim lMtFull As RndvMt

            lParameterDefinitionMethodDefinitions = New List(Of MethodDefinitionFullDTO)

            lParameterDefinition = Session.Context.RndvPr.FindFast(Session.Context, aParameterDefinitionId, aParameterDefinitionVersion)
            If lParameterDefinition Is Nothing Then Throw New InconsistencyException(String.Format(GetTranslatedException("ParameterDefIDNotFound")))

            For Each lPrMt As RndvPrMt In lParameterDefinition.RndvPrMt
                ' The method fields come from the resolved RndvMt. Only Sequence is taken from the
                ' link row below.
                lMtFull = New NavigableRndvPrMt(Session, lPrMt, True).RndvMt

                Dim lParameterDefinitionMethodDefinition As New MethodDefinitionFullDTO()

                CustomMapper.Map(lMtFull, lParameterDefinitionMethodDefinition)
                ' Save looks links up by MT plus Sequence, so Sequence is what tells apart
                ' repeated links to the same method.
                lParameterDefinitionMethodDefinition.Sequence = lPrMt.SEQ

                lParameterDefinitionMethodDefinitions.Add(lParameterDefinitionMethodDefinition)
            Next

            lMethodDefinitions = lParameterDefinitionMethodDefinitions
            Return lMethodDefinitions
        End Function

        ''' <summary>
        ''' Stages one new RndvPrMt per DTO, with PR and the other columns filled by the mapper.
        ''' aParentVersion must have a value, because reading .Value on Nothing throws
        ''' InvalidOperationException.
        ''' </summary>
        Friend Sub InsertMethodDefinition(ByVal aMethodDefinitions As List(Of ParameterDefinitionMethodDefinitionFullDTO), ByVal aParentVersion As Decimal?)
            Dim lPrMt As RndvPrMt

            For Each lMethodDefinition In aMethodDefinitions
                lPrMt = New RndvPrMt

                CustomMapper.Map(lMethodDefinition, lPrMt)

                ' These lines fill defaults for unset fields. ALLOW_ADD goes from Undefined to
                ' True, IGNORE_OTHER to False, and INVERT_FREQ to True. An ACCURACY of 0 becomes
                ' 2, while an ACCURACY of 3 is kept.
                lPrMt.ALLOW_ADD = If(lPrMt.ALLOW_ADD = NullableBool.Undefined, NullableBool.True, lPrMt.ALLOW_ADD)
                lPrMt.IGNORE_OTHER = If(lPrMt.IGNORE_OTHER = NullableBool.Undefined, NullableBool.False, lPrMt.IGNORE_OTHER)
                lPrMt.ACCURACY = If(lPrMt.ACCURACY = 0, 2, lPrMt.ACCURACY)
                lPrMt.INVERT_FREQ = If(lPrMt.INVERT_FREQ = NullableBool.Undefined, NullableBool.True, lPrMt.INVERT_FREQ)
                ' This overrides whatever version the mapper copied, so every inserted row lands
                ' under the given parent version.
                lPrMt.VERSION = aParentVersion.Value
                lPrMt.WHAT = What.Ins.ToString
                ' AddDescriptionToAudit reads the row's WHAT, so WHAT has to be set on the line
                ' before.
                AddDescriptionToAudit(lPrMt)

                Session.Context.RndvPrMt.AddFast(Session.Context, lPrMt)
            Next lMethodDefinition
        End Sub

        ''' <summary>
        ''' Returns header DTOs carrying the method description. If any single link's method cannot
        ''' be resolved, the whole call fails with InconsistencyException. The IQueryable wraps an
        ''' in-memory list, so any further query operators run in memory, not against the database.
        ''' </summary>
        Friend Function GetHeaderRelations(ByVal aParameterDefinitionId As Decimal, ByVal aParameterDefinitionVersion As Decimal) As IQueryable(Of ParameterDefinitionMethodDefinitionHeaderDTO)
            Dim lParameterDefinitionMt As RndvPr
            Dim lParameterDefinitionMts As List(Of ParameterDefinitionMethodDefinitionHeaderDTO)
            Dim lParameterDefinitionMtsQuery As IQueryable(Of ParameterDefinitionMethodDefinitionHeaderDTO)
            Dim lMt As RndvMt

            lParameterDefinitionMt = Session.Context.RndvPr.FindFast(Session.Context, aParameterDefinitionId, aParameterDefinitionVersion)
            lParameterDefinitionMts = New List(Of ParameterDefinitionMethodDefinitionHeaderDTO)

            For Each lPrMt In lParameterDefinitionMt.RndvPrMt
                Dim lParameterDefinitionWorkOrder As New ParameterDefinitionMethodDefinitionHeaderDTO
                CustomMapper.Map(lPrMt, lParameterDefinitionWorkOrder)

                lMt = New NavigableRndvPrMt(Session, lPrMt, True).RndvMt
                If lMt Is Nothing Then Throw New InconsistencyException(String.Format(GetTranslatedException("MethodDefIDNotFound")))

                ' The link row has no description of its own, so the description is copied from
                ' the resolved method.
                lParameterDefinitionWorkOrder.Description = lMt.DESCRIPTION
                lParameterDefinitionMts.Add(lParameterDefinitionWorkOrder)
            Next
            lParameterDefinitionMtsQuery = lParameterDefinitionMts.AsQueryable
            Return lParameterDefinitionMtsQuery
        End Function

        ''' <summary>
        ''' Works like GetHeaderRelations but tolerates missing methods. Each DTO also gets its
        ''' attribute headers and a UseCurrentVersion flag, and the list is sorted by Position.
        ''' </summary>
        Friend Function GetFullRelations(ByVal aParameterDefinitionId As Decimal, ByVal aParameterDefinitionVersion As Decimal) As IQueryable(Of ParameterDefinitionMethodDefinitionFullDTO)
            Dim lParameterDefinitionMt As RndvPr
            Dim lParameterDefinitionMts As List(Of ParameterDefinitionMethodDefinitionFullDTO)
            Dim lMt As RndvMt
            Dim lMtFull As RndvMt

            lParameterDefinitionMt = Session.Context.RndvPr.FindFast(Session.Context, aParameterDefinitionId, aParameterDefinitionVersion)
            lParameterDefinitionMts = New List(Of ParameterDefinitionMethodDefinitionFullDTO)

            For Each lPrMt In lParameterDefinitionMt.RndvPrMt


                Dim lParameterDefinitionMethodDefinition As New ParameterDefinitionMethodDefinitionFullDTO
                CustomMapper.Map(lPrMt, lParameterDefinitionMethodDefinition)

                lMt = New NavigableRndvPrMt(Session, lPrMt, True).RndvMt
                If lMt Is Nothing Then
                    ' When navigation finds nothing, this falls back to the first RndvMt with the
                    ' same MT id, whatever its version. Only that method's short description is
                    ' used, and Description keeps whatever the mapper set from the link.
                    lMtFull = Session.Context.RndvMt.FirstOrDefault(Function(x) x.MT = lPrMt.MT)
                    If lMtFull Is Nothing Then
                        Dim lMessage As String = String.Format(GetTranslatedException("MethodDoesNotExist"))
                        Log.Warn(lMessage)
                        ' A link whose method id exists nowhere is logged and left out, so the
                        ' result can hold fewer items than there are links.
                        Continue For
                    Else
                        lParameterDefinitionMethodDefinition.ShortDescription = lMtFull.SHORT_DESC
                    End If
                Else
                    lParameterDefinitionMethodDefinition.Description = lMt.DESCRIPTION
                    lParameterDefinitionMethodDefinition.ShortDescription = lMt.SHORT_DESC
                End If

                ' Attribute headers are keyed by parent id and version plus MT, MT_Version and
                ' Sequence. The .Value calls throw if the mapper left MT or MT_Version as Nothing.
                lParameterDefinitionMethodDefinition.Attributes = New ParameterDefinitionMethodDefinitionAttributes(Session).GetHeaders(aParameterDefinitionId, aParameterDefinitionVersion, lParameterDefinitionMethodDefinition.MT.Value, lParameterDefinitionMethodDefinition.MT_Version.Value, lParameterDefinitionMethodDefinition.Sequence)
                ' An MT_Version of -1 means "use the current method version", and Save writes -1
                ' back whenever this flag is set. For example, MT_Version -1 gives True, while
                ' MT_Version 3 or Nothing gives False.
                lParameterDefinitionMethodDefinition.UseCurrentVersion = lParameterDefinitionMethodDefinition.MT_Version IsNot Nothing AndAlso lParameterDefinitionMethodDefinition.MT_Version.Value = -1

                lParameterDefinitionMts.Add(lParameterDefinitionMethodDefinition)
            Next
            Dim lResult As List(Of ParameterDefinitionMethodDefinitionFullDTO) = lParameterDefinitionMts
            ' OrderBy is a stable sort, so links with equal Position keep their link-collection
            ' order.
            Return lResult.OrderBy(Function(aX) aX.Position).AsQueryable
        End Function

        ''' <summary>
        ''' Runs three normalisation steps in order: sequences for new items, then their positions,
        ''' then renumbering so positions are consecutive. This must come before Save, because Save
        ''' finds rows and old DTOs by Sequence.Value, which throws on Nothing.
        ''' </summary>
        Friend Sub Update(ByVal aNewMethodDefinitions As List(Of ParameterDefinitionMethodDefinitionFullDTO), ByVal aOldMethodDefinitions As List(Of ParameterDefinitionMethodDefinitionFullDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

            'Get the sequence that will be assigned to the new Method definitions.
            SequenceCalculator.AssignSequenceToNewItems(aNewMethodDefinitions.ToEnumerable)

            'Save the position for the new items
            SequenceCalculator.AssignPositionToNewItems(aNewMethodDefinitions.ToEnumerable)

            'Calculate the positions in case they are not consecutive.
            SequenceCalculator.VerifyAndUpdatePositions(aNewMethodDefinitions.ToEnumerable, True)

            ' The comparison runs after normalisation. A change that only renumbers positions
            ' therefore still counts as a difference and triggers Save.
            Dim lObjectComparer = CompareObjectsUtils.GetObjectComparer()

            Dim lCompareResult = lObjectComparer.Compare(aNewMethodDefinitions, aOldMethodDefinitions)

            ' When the comparer reports no differences, nothing is staged, not even audit entries.
            If lCompareResult.Differences.Any Then
                Save(aNewMethodDefinitions, aOldMethodDefinitions, aParentId, aParentVersion)
            End If
        End Sub

        ''' <summary>
        ''' Counts the stored links for one parent id and version. Querying the DbSet directly
        ''' counts only database rows, not additions still pending in the context. Both arguments
        ''' must have values.
        ''' </summary>
        Private Function GetMethodDefCount(ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?) As Integer
            Return (From x In Session.Context.RndvPrMt
                              Where x.PR = aParentId.Value _
                                    AndAlso x.VERSION = aParentVersion.Value).Count
        End Function

        ''' <summary>
        ''' Pairs each new DTO with the old DTO that has the same PR, Version, MT and Sequence, and
        ''' with the database row under the same key. It removes each matched old DTO from
        ''' aOldMethodDefinitions, which mutates the caller's collection. Afterwards that collection
        ''' holds only links that disappeared.
        ''' </summary>
        Private Sub Save(ByVal aNewMethodDefinitions As IEnumerable(Of ParameterDefinitionMethodDefinitionFullDTO), ByVal aOldMethodDefinitions As ICollection(Of ParameterDefinitionMethodDefinitionFullDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            For Each lMethodDefinitionDTO In aNewMethodDefinitions


                ' UseCurrentVersion overrides an explicit version. For example, UseCurrentVersion
                ' True with MT_Version 4 is stored as -1.
                If lMethodDefinitionDTO.UseCurrentVersion AndAlso lMethodDefinitionDTO.MT_Version <> -1 Then lMethodDefinitionDTO.MT_Version = -1

                ' PR, Version, MT and Sequence must all have values on both lists, or the .Value
                ' calls throw.
                Dim lOldMethodDefinitionDTO = aOldMethodDefinitions.FirstOrDefault(Function(aX) aX.PR.Value = lMethodDefinitionDTO.PR.Value AndAlso aX.Version.Value = lMethodDefinitionDTO.Version.Value AndAlso aX.MT.Value = lMethodDefinitionDTO.MT.Value AndAlso aX.Sequence.Value = lMethodDefinitionDTO.Sequence.Value)
                ' The row is looked up by the parent id and version passed in, not by the DTO's
                ' own PR and Version.
                Dim lItemFromDatabase = Session.Context.RndvPrMt.FindFast(Session.Context, aParentId, aParentVersion, lMethodDefinitionDTO.MT, lMethodDefinitionDTO.Sequence)
                If lOldMethodDefinitionDTO IsNot Nothing Then
                    ' Removing the match means it cannot pair with a second new DTO, and it keeps
                    ' the leftovers exact for the deletion step below.
                    aOldMethodDefinitions.Remove(lOldMethodDefinitionDTO)
                End If

                ' Whether a link is added or updated depends on the database row, not on the old
                ' DTO. A new DTO with no old counterpart still updates an existing row.
                AddOrUpdate(lMethodDefinitionDTO, lOldMethodDefinitionDTO, lItemFromDatabase, aParentId, aParentVersion)

            Next lMethodDefinitionDTO

            'It's necessary to preform a check to verify if there are entities created in the profile parameter bridge that are using the removed methods.
            If aOldMethodDefinitions.Count > 0 Then CheckPpPrMtBridgeConsistency(aNewMethodDefinitions, aOldMethodDefinitions, aParentId.Value)

            ' Each leftover old DTO is turned back into its database row by parent id and version,
            ' MT and Sequence, and rows that are no longer found are skipped. The consistency
            ' check above runs before this loop. If it throws BusinessException, no link is
            ' deleted, although additions and updates from the first loop are already staged in
            ' the context.
            For Each lMethodDefinition In aOldMethodDefinitions.Select(Function(lOldParameterProfile) New With {.lItemFromDatabase = Session.Context.RndvPrMt.FindFast(Session.Context, aParentId, aParentVersion, lOldParameterProfile.MT, lOldParameterProfile.Sequence), .lAttributes = lOldParameterProfile.Attributes})
                If lMethodDefinition.lItemFromDatabase IsNot Nothing Then
                    ' Del is the What code that AddDescriptionToAudit passes on for this row.
                    lMethodDefinition.lItemFromDatabase.WHAT = What.Del.ToString
                    AddDescriptionToAudit(lMethodDefinition.lItemFromDatabase)

                    Session.Context.RndvPrMt.Remove(lMethodDefinition.lItemFromDatabase)
                    ' Passing an empty new list with the old attributes as the old list makes
                    ' Attributes.Update treat every attribute as removed.
                    If lMethodDefinition.lAttributes IsNot Nothing AndAlso lMethodDefinition.lAttributes.Any Then
                        'Delete all the attributes.
                        Attributes.Update(New List(Of AttributeDTO), lMethodDefinition.lAttributes.ToList, lMethodDefinition.lItemFromDatabase)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' A missing database row leads to an insert. Otherwise the row is updated, and
        ''' aOldMethodDefinition may be Nothing there.
        ''' </summary>
        Private Sub AddOrUpdate(ByVal aNewMethodDefinition As ParameterDefinitionMethodDefinitionFullDTO, ByVal aOldMethodDefinition As ParameterDefinitionMethodDefinitionFullDTO, ByVal aItemFromDb As RndvPrMt, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            If aItemFromDb Is Nothing Then
                AddMethodDefinition(aNewMethodDefinition, aParentId, aParentVersion)
            Else
                UpdateMethodDefinition(aNewMethodDefinition, aOldMethodDefinition, aItemFromDb)
            End If
        End Sub

        ''' <summary>
        ''' Builds a new row from the DTO. Unset frequency types default to Always, and
        ''' InheritAttributes Undefined becomes NotSpecified. Sequence and MT must have values, and
        ''' the parent arguments must not be Nothing.
        ''' </summary>
        Private Sub AddMethodDefinition(ByVal aMethodDefinition As ParameterDefinitionMethodDefinitionFullDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

            Dim lRndvPrMt As RndvPrMt

            lRndvPrMt = New RndvPrMt With {.PR = aParentId.Value,
            .VERSION = aParentVersion.Value,
            .SEQ = aMethodDefinition.Sequence.Value,
            .MT = aMethodDefinition.MT.Value,
            .MT_VERSION = aMethodDefinition.MT_Version,
            .FORMAT = aMethodDefinition.Format,
            .FREQ_TP = If(aMethodDefinition.FrequencyType = FrequencyType.Undefined, FrequencyType.Always, aMethodDefinition.FrequencyType),
            .INHERIT_AU = If(aMethodDefinition.InheritAttributes = RnD.Common.Enums.ThreeState.Undefined, RnD.Common.Enums.ThreeState.NotSpecified, aMethodDefinition.InheritAttributes),
            .FREQ_UNIT = aMethodDefinition.FrequencyUnit,
            .FREQ_VAL = aMethodDefinition.FrequencyValue,
            .IGNORE_OTHER = aMethodDefinition.IgnoreOther,
            .INVERT_FREQ = aMethodDefinition.InvertFrequency,
            .NR_MEASUR = aMethodDefinition.NrMeasure,
            .LAST_CNT = aMethodDefinition.LastCount,
            .LAST_SCHED = aMethodDefinition.LastScheduled,
            .LAST_VAL = aMethodDefinition.LastValue,
            .UNIT = aMethodDefinition.Unit,
            .POSITION = aMethodDefinition.Position}

            ' ALLOW_ADD and INVERT_FREQ default from Undefined to True. ACCURACY defaults to 2
            ' only when it is Nothing. IGNORE_OTHER keeps whatever the DTO held.
            With lRndvPrMt
                .ALLOW_ADD = If(.ALLOW_ADD = NullableBool.Undefined, NullableBool.True, .ALLOW_ADD)
                .ACCURACY = If(.ACCURACY Is Nothing, 2, .ACCURACY)
                .INVERT_FREQ = If(.INVERT_FREQ = NullableBool.Undefined, NullableBool.True, .INVERT_FREQ)
                .WHAT = What.Ins.ToString()
                AddDescriptionToAudit(lRndvPrMt)
                ' A count-based frequency forces the unit to "sc" whatever the DTO sent. For
                ' example, FrequencyType CountBased with FrequencyUnit "dd" is stored as "sc".
                .FREQ_UNIT = If(.FREQ_TP = FrequencyType.CountBased, "sc", .FREQ_UNIT)
            End With

            Session.Context.RndvPrMt.AddFast(Session.Context, lRndvPrMt)

            ' Each attribute is stamped with the parent id and version. The row just added is then
            ' looked up again by its key and used as the attribute parent. Attributes are inserted
            ' by passing an empty old list.
            If aMethodDefinition.Attributes IsNot Nothing AndAlso aMethodDefinition.Attributes.Any Then
                Dim lAttributes = aMethodDefinition.Attributes.ToList
                For Each lAttribute In lAttributes
                    lAttribute.ParentId = aParentId
                    lAttribute.ParentVersion = aParentVersion
                Next
                Dim lParentPrMt As RndvPrMt = Session.Context.RndvPrMt.FindFast(Session.Context, aParentId, aParentVersion, aMethodDefinition.MT, aMethodDefinition.Sequence)
                Attributes.Update(lAttributes, New List(Of AttributeDTO), lParentPrMt)
            End If
        End Sub

        ''' <summary>
        ''' Uses the old DTO as the baseline when one is given, and otherwise maps the current
        ''' database row into one. Link fields change only when the comparer finds differences.
        ''' Attributes are reconciled on every call.
        ''' </summary>
        Private Sub UpdateMethodDefinition(ByVal aNewMethodDefinition As ParameterDefinitionMethodDefinitionFullDTO, ByVal aOldMethodDefinition As ParameterDefinitionMethodDefinitionFullDTO, ByVal aItemFromDb As RndvPrMt)
            Dim lObjectComparer = CompareObjectsUtils.GetObjectComparer(GetType(ParameterDefinitionMethodDefinitionFullDTO))
            Dim lOldMethodDefinition As New ParameterDefinitionMethodDefinitionFullDTO

            If aOldMethodDefinition IsNot Nothing Then
                lOldMethodDefinition = aOldMethodDefinition
            Else
                CustomMapper.Map(aItemFromDb, lOldMethodDefinition)
            End If

            Dim lCompareResul = lObjectComparer.Compare(aNewMethodDefinition, lOldMethodDefinition)

            If lCompareResul.Differences.Any Then
                Dim lObjDiff As New ParameterDefinitionMethodDefinitionFullDTO

                ' The diff object starts as a copy of the stored row. SetObjectDifferenceOnly then
                ' overwrites only the fields the comparison found different, so unchanged columns
                ' keep their stored values.
                CustomMapper.Map(aItemFromDb, lObjDiff)

                'Get deactivated fields only 
                lCompareResul.SetObjectDifferenceOnly(lObjDiff)
                ' For updates, an Undefined InheritAttributes becomes No, whereas
                ' AddMethodDefinition uses NotSpecified.
                lObjDiff.InheritAttributes = If(aNewMethodDefinition.InheritAttributes = RnD.Common.Enums.ThreeState.Undefined, RnD.Common.Enums.ThreeState.No, aNewMethodDefinition.InheritAttributes)

                ' SEQ is part of the row's key, so a new sequence cannot be written in place. The
                ' stored row is copied, the original is removed, the diff is mapped onto the copy,
                ' and the copy is added as a new row. Both rows are marked InsDel.
                If lObjDiff.Sequence <> aItemFromDb.SEQ Then
                    'Change sequence in database
                    Dim lPrMt As New RndvPrMt With {.ACCURACY = aItemFromDb.ACCURACY,
                                                    .ALLOW_ADD = aItemFromDb.ALLOW_ADD,
                                                    .FORMAT = aItemFromDb.FORMAT,
                                                    .FREQ_TP = aItemFromDb.FREQ_TP,
                                                    .FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "sc", aItemFromDb.FREQ_UNIT),
                                                    .FREQ_VAL = aItemFromDb.FREQ_VAL,
                                                    .IGNORE_OTHER = aItemFromDb.IGNORE_OTHER,
                                                    .INHERIT_AU = aItemFromDb.INHERIT_AU,
                                                    .INVERT_FREQ = aItemFromDb.INVERT_FREQ,
                                                    .LAST_CNT = aItemFromDb.LAST_CNT,
                                                    .LAST_SCHED = aItemFromDb.LAST_SCHED,
                                                    .LAST_VAL = aItemFromDb.LAST_VAL,
                                                    .MT = aItemFromDb.MT,
                                                    .MT_VERSION = aItemFromDb.MT_VERSION,
                                                    .NR_MEASUR = aItemFromDb.NR_MEASUR,
                                                    .PR = aItemFromDb.PR,
                                                    .ST_BASED_FREQ = aItemFromDb.ST_BASED_FREQ,
                                                    .UNIT = aItemFromDb.UNIT,
                                                    .VERSION = aItemFromDb.VERSION,
                                                    .POSITION = aItemFromDb.POSITION}
                    aItemFromDb.WHAT = What.InsDel.ToString
                    Session.Context.RndvPrMt.RemoveFast(Session.Context, aItemFromDb)

                    CustomMapper.Map(lObjDiff, lPrMt)
                    ' FREQ_UNIT is forced again after mapping because the mapper may have
                    ' overwritten it. The check uses the stored row's FREQ_TP.
                    lPrMt.FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "sc", aItemFromDb.FREQ_UNIT)
                    lPrMt.WHAT = What.InsDel.ToString()

                    Session.Context.RndvPrMt.AddFast(Session.Context, lPrMt)
                Else
                    ' The key is unchanged, so the diff is mapped straight onto the tracked row,
                    ' and the context picks up the edit.
                    CustomMapper.Map(lObjDiff, aItemFromDb)
                    aItemFromDb.FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "sc", aItemFromDb.FREQ_UNIT)
                End If
            End If

            ' The row is looked up by the new DTO's key, which after a sequence change is the
            ' newly added copy. Nothing attribute lists are treated as empty lists.
            Dim lMethodDefinition As RndvPrMt = Session.Context.RndvPrMt.FindFast(Session.Context, aNewMethodDefinition.PR, aNewMethodDefinition.Version, aNewMethodDefinition.MT, aNewMethodDefinition.Sequence)
            Attributes.Update(If(aNewMethodDefinition.Attributes IsNot Nothing, aNewMethodDefinition.Attributes.ToList, New List(Of AttributeDTO)), If(lOldMethodDefinition.Attributes IsNot Nothing, lOldMethodDefinition.Attributes.ToList, New List(Of AttributeDTO)), lMethodDefinition)
            ' The original row is marked InsDel and given an audit description on every call,
            ' whether or not its fields differed.
            aItemFromDb.WHAT = What.InsDel.ToString()
            AddDescriptionToAudit(aItemFromDb)
        End Sub

        ''' <summary>
        ''' Collects the MT ids used by profile-parameter rows for this parameter id, across all
        ''' versions, whose profile is ACTIVE True or has ALLOW_MODIFY 2. It throws
        ''' BusinessException, naming the old description, when such an MT is among the removed
        ''' links and absent from the new list. For example, if a profile uses MT 10 and MT 10 is
        ''' removed, it throws. If MT 10 survives under another sequence, it does not.
        ''' </summary>
        Private Sub CheckPpPrMtBridgeConsistency(ByVal aNewMethodDefinitions As IEnumerable(Of ParameterDefinitionMethodDefinitionFullDTO), aOldMethodDefinitions As IEnumerable(Of ParameterDefinitionMethodDefinitionFullDTO), ByVal aParentId As Decimal)
            Dim lOldMtIds As List(Of Decimal)
            Dim lNewMtIds As List(Of Decimal)

            'Check if any entity is removed or changed in the parameter definition method parameter bridge
            Dim lPpPrMtMtIds = (From lPpPr In Session.Context.RndvPpPr
                                Where lPpPr.PR = aParentId _
                                AndAlso lPpPr.MT IsNot Nothing
                                Join lPp In Session.Context.RndvPp On lPpPr.PP Equals lPp.PP And lPpPr.VERSION Equals lPp.VERSION
                                Where lPp.ACTIVE = NullableBool.True OrElse lPp.ALLOW_MODIFY = 2
                                Select lPpPr.MT.Value).ToList()

            ' When no profile references a method, nothing further is checked.
            If lPpPrMtMtIds.Count <> 0 Then

                lNewMtIds = aNewMethodDefinitions.Select(Function(x) x.MT.Value).ToList()
                lOldMtIds = aOldMethodDefinitions.Select(Function(x) x.MT.Value).ToList()

                For Each lPrMt In lPpPrMtMtIds

                    If lOldMtIds.IndexOf(lPrMt) > -1 Then
                        If lNewMtIds.IndexOf(lPrMt) < 0 Then
                            ' If several removed links share this MT, the first one's description
                            ' goes into the message.
                            Dim lMethodDefinition As ParameterDefinitionMethodDefinitionFullDTO = aOldMethodDefinitions.First(Function(x) x.MT.Value = lPrMt)
                            Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("MethodUsedInParameterProfile"), lMethodDefinition.Description))
                        End If
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Returns the next free SEQ as one more than the highest SEQ among tracked local rows and
        ''' database rows, or 1 when there are none. For example, SEQ values 1, 2 and 5 give 6. Rows
        ''' present both locally and in the database appear twice, which does not change Max.
        ''' </summary>
        Private Function GetSequenceNumber(ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?) As Decimal
            Dim lResult As Decimal
            Dim lRndvPrMtAll As List(Of RndvPrMt)

            lRndvPrMtAll = (From aX In Session.Context.RndvPrMt.Local
                              Where aX.PR = aParentId.Value _
                                    AndAlso aX.VERSION = aParentVersion.Value).ToList

            lRndvPrMtAll.AddRange((From aX In Session.Context.RndvPrMt
                                  Where aX.PR = aParentId.Value _
                                        AndAlso aX.VERSION = aParentVersion.Value).ToList)

            If lRndvPrMtAll.Any = False Then
                lResult = 1
            Else
                lResult = lRndvPrMtAll.Select(Function(aX) aX.SEQ).Max + 1
            End If

            Return lResult
        End Function

        ''' <summary>
        ''' Created once per instance on first use and reused afterwards, so every attribute update
        ''' shares this class's session.
        ''' </summary>
        Private ReadOnly Property Attributes As ParameterDefinitionMethodDefinitionAttributes
            Get
                If mParameterDefinitionMethodDefinitionAttributes Is Nothing Then mParameterDefinitionMethodDefinitionAttributes = New ParameterDefinitionMethodDefinitionAttributes(Session)
                Return mParameterDefinitionMethodDefinitionAttributes
            End Get
        End Property

        ''' <summary>
        ''' Takes the short description of the linked method, falling back to the first RndvMt with
        ''' the same MT id. It passes that description as MT_SHORT_DESC together with the row's
        ''' current WHAT. When neither lookup finds a method, the string keeps its default of
        ''' Nothing, and that is what gets passed.
        ''' </summary>
        Private Sub AddDescriptionToAudit(ByVal aPrMt As RndvPrMt)
            Dim lShortDesc As String

            Dim lNavPrMt As New NavigableRndvPrMt(Session, aPrMt, True)
            Dim lMtShort As RndvMt = lNavPrMt.RndvMt

            If lMtShort Is Nothing Then
                Dim lMtFull As RndvMt = Session.Context.RndvMt.FirstOrDefault(Function(x) x.MT = aPrMt.MT)
                If lMtFull IsNot Nothing Then
                    lShortDesc = lMtFull.SHORT_DESC
                End If
            Else
                lShortDesc = lMtShort.SHORT_DESC
            End If

            Dim lAdditionaProperties = New Dictionary(Of String, Object)
            lAdditionaProperties.Add("MT_SHORT_DESC", lShortDesc)

            aPrMt.SetAuditWhatDescription(aPrMt.WHAT, Session, Nothing, lAdditionaProperties)
        End Sub
    End Class
End Namespace
