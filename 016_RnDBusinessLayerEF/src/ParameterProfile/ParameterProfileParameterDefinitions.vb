' Reads, inserts, updates and deletes the parameter definitions that belong to one parameter
' profile, identified by id, version, context and five context keys. Each definition is written as
' an RndvPpPr row, and its specs and attributes are handed to the lazily created Specs and
' Attributes helpers, which share this object's Session. Update compares the caller's new and old
' DTO lists. Only when they differ does it run Save. Save adds or updates each new definition and
' then deletes the rows left in the old list. Every added, changed or deleted row gets a WHAT code
' and an audit description that includes the referenced parameter's short description.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF.ExtensionMethods
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Navigable
Imports Ninject.Infrastructure.Language

Namespace ParameterProfile
''' <summary>
''' Business object for the definitions of one profile; every database access goes through the
''' Session passed to the constructor.
''' </summary>
Public Class ParameterProfileParameterDefinitions
    Inherits BusinessObject

#Region "Constructors"

    ''' <summary>
    ''' Friend, so only code in this assembly can create it; the session is kept by the base class
    ''' and reused by the Specs and Attributes helpers.
    ''' </summary>
    Friend Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Adds one row per DTO under the given parent version. aParentVersion must hold a value,
    ''' because calling Value on an empty Nullable throws InvalidOperationException. Only the mapped
    ''' row is added: no audit description is built, and the DTO's specs and attributes are not
    ''' written here.
    ''' </summary>
    Public Sub InsertParameterDefinitions(ByVal aParameterDefinitions As List(Of ParameterProfileParameterDefinitionFullDTO), ByVal aParentVersion As Nullable(Of Decimal))
        For Each lParameterDefinition In aParameterDefinitions
            Dim lNewParameterDefinition = New RnD.Model.EF.RndvPpPr
            CustomMapper.Map(lParameterDefinition, lNewParameterDefinition)
            ' An undefined ALLOW_ADD flag defaults to True; a flag that was mapped as True or
            ' False is kept.
            lNewParameterDefinition.ALLOW_ADD = If(lNewParameterDefinition.ALLOW_ADD = NullableBool.Undefined, NullableBool.True, lNewParameterDefinition.ALLOW_ADD)
            lNewParameterDefinition.VERSION = aParentVersion.Value
            lNewParameterDefinition.WHAT = What.PARAMETER_DEFINITION_ADD.ToString()
            Session.Context.RndvPpPr.AddFast(Session.Context, lNewParameterDefinition)
        Next
    End Sub

    ''' <summary>
    ''' Loads the profile, which throws BusinessException when it does not exist. Each of its
    ''' RndvPpPr rows becomes a DTO enriched from the referenced parameter definition, and the
    ''' result is sorted by Position. The list is built in memory, so the IQueryable only wraps
    ''' objects that are already loaded.
    ''' </summary>
    Public Function GetFullRelations(ByVal aParameterProfileId As Decimal?, ByVal aVersion As Decimal?, ByVal aContext As Decimal, ByVal aKey1 As String, ByVal aKey2 As String, ByVal aKey3 As String, ByVal aKey4 As String, ByVal aKey5 As String, Optional ByVal aOverruleProperties As Boolean = False) As IQueryable(Of ParameterProfileParameterDefinitionFullDTO)
        Dim lParameterProfile As RnD.Model.EF.RndvPp = GetParameterProfile(aParameterProfileId, aVersion, aContext, aKey1, aKey2, aKey3, aKey4, aKey5)
        Dim lParameterDefinitionList = New List(Of ParameterProfileParameterDefinitionFullDTO)

        For Each lParameterDefinition In lParameterProfile.RndvPpPr
            Dim lParameterDefinitionDTO = New ParameterProfileParameterDefinitionFullDTO
            CustomMapper.Map(lParameterDefinition, lParameterDefinitionDTO)
            ' Looks up the parameter definition referenced by this row through the navigable
            ' wrapper; the row's own PR and PR version drive the lookup.
            Dim lReferencedParameterDefinition As RnD.Model.EF.RndvPr = New NavigableRndvPpPr(Session, lParameterDefinition, True).RndvPr
            If lReferencedParameterDefinition Is Nothing Then
                ' Fallback when the referenced definition is not found: the first RndvPr with the
                ' same PR, of any version, supplies only the short description. Description, unit
                ' and format are then left as mapped.
                Dim lPR As RnD.Model.EF.RndvPr = Session.Context.RndvPr.FirstOrDefault(Function(x) x.PR = lParameterDefinition.PR)
                If lPR Is Nothing Then
                    ' The row points at a parameter that does not exist at all, so the profile
                    ' data is inconsistent.
                    Throw New InconsistencyException(String.Format(GetTranslatedException("ParameterDefReferencedPp")))
                Else
                    lParameterDefinitionDTO.ShortDescription = lPR.SHORT_DESC
                End If
            Else
                lParameterDefinitionDTO.Description = lReferencedParameterDefinition.DESCRIPTION
                lParameterDefinitionDTO.ShortDescription = lReferencedParameterDefinition.SHORT_DESC

                ' With aOverruleProperties, an empty Unit or Format on the profile row is filled
                ' from the referenced definition, while values set on the row win. PR_Version is
                ' always replaced by the referenced definition's version.
                If aOverruleProperties Then
                    If String.IsNullOrEmpty(lParameterDefinitionDTO.Unit) Then
                        lParameterDefinitionDTO.Unit = lReferencedParameterDefinition.UNIT
                    End If

                    If String.IsNullOrEmpty(lParameterDefinitionDTO.Format) Then
                        lParameterDefinitionDTO.Format = lReferencedParameterDefinition.FORMAT
                    End If
                    lParameterDefinitionDTO.PR_Version = lReferencedParameterDefinition.VERSION
                End If
            End If

            lParameterDefinitionDTO.Attributes = New List(Of AttributeDTO)
            ' Only the first spec header for this PR and Sequence is kept.
            lParameterDefinitionDTO.Specs = Specs.GetHeaders(aParameterProfileId, aVersion, aContext, aKey1, aKey2, aKey3, aKey4, aKey5, lParameterDefinitionDTO.PR, lParameterDefinitionDTO.Sequence).Take(1)
            ' A stored PR_Version of -1 marks "use the current version of the parameter". For
            ' example, -1 gives True, while 3 or Nothing gives False.
            lParameterDefinitionDTO.UseCurrentVersion = (lParameterDefinitionDTO.PR_Version IsNot Nothing AndAlso lParameterDefinitionDTO.PR_Version = -1)
            lParameterDefinitionList.Add(lParameterDefinitionDTO)
        Next

        Return lParameterDefinitionList.OrderBy(Function(aX) aX.Position).AsQueryable
    End Function

    ''' <summary>
    ''' Entry point for saving an edited list. New items first get sequences and positions.
    ''' Positions are then checked, and the call is told whether the stored row count differs from
    ''' the caller's old list. The lists are then deep-compared, and nothing is written when they
    ''' are equal.
    ''' </summary>
    Public Sub Update(ByVal aNewParameterDefinitions As List(Of ParameterProfileParameterDefinitionFullDTO), ByVal aOldParameterDefinitions As List(Of ParameterProfileParameterDefinitionFullDTO), ByVal aParameterProfile As ParameterProfileFullDTO)

        SequenceCalculator.AssignSequenceToNewItems(aNewParameterDefinitions.ToEnumerable())
        SequenceCalculator.AssignPositionToNewItems(aNewParameterDefinitions.ToEnumerable())
        ' The last argument is True when the database count for this profile differs from
        ' aOldParameterDefinitions.Count. For example, 5 stored rows against 4 old DTOs passes
        ' True.
        SequenceCalculator.VerifyAndUpdatePositions(aNewParameterDefinitions.ToEnumerable(), GetParameterCount(aParameterProfile.ObjectId, aParameterProfile.ObjectVersion, aParameterProfile.Context, aParameterProfile.CONTEXT_KEY1, aParameterProfile.CONTEXT_KEY2, aParameterProfile.CONTEXT_KEY3, aParameterProfile.CONTEXT_KEY4, aParameterProfile.CONTEXT_KEY5) <> aOldParameterDefinitions.Count)

        Dim lCompareLogic = CompareObjectsUtils.GetObjectComparer

        ' Compares the whole new list with the whole old list; any single difference triggers a
        ' full Save over every item.
        Dim comparisonRes = lCompareLogic.Compare(aNewParameterDefinitions, aOldParameterDefinitions)

        If comparisonRes.Differences.Any Then
            Save(aNewParameterDefinitions, aOldParameterDefinitions, aParameterProfile)
        End If

    End Sub

    ''' <summary>
    ''' Processes every new definition first and then deletes what is left of the old list.
    ''' aOldParameterDefinitions is changed in place: each matched old item is removed from it.
    ''' Whatever remains after the first loop is treated as deleted.
    ''' </summary>
    Protected Sub Save(ByVal aNewParameterDefinitions As ICollection(Of ParameterProfileParameterDefinitionFullDTO), ByVal aOldParameterDefinitions As ICollection(Of ParameterProfileParameterDefinitionFullDTO), ByVal aParameterProfile As ParameterProfileFullDTO)
        For Each lNewParameterDefinition In aNewParameterDefinitions
            ' A definition flagged UseCurrentVersion is stored with PR_Version -1. A Nothing
            ' PR_Version stays Nothing, because only a non-empty value other than -1 is replaced.
            If lNewParameterDefinition.UseCurrentVersion Then
                If lNewParameterDefinition.PR_Version IsNot Nothing AndAlso lNewParameterDefinition.PR_Version <> -1 Then
                    lNewParameterDefinition.PR_Version = -1
                End If
            End If
            ' The version comes from the profile, so the old-item match and later lookups use the
            ' profile's version.
            lNewParameterDefinition.Version = aParameterProfile.ObjectVersion

            ' The old counterpart must agree on PR, PP, Version and Sequence. A definition whose
            ' sequence changed therefore finds no old match.
            Dim lOldParameterDefinition = aOldParameterDefinitions.FirstOrDefault(Function(aX) aX.PR.Equals(lNewParameterDefinition.PR) AndAlso
                                                                                                aX.PP.Equals(lNewParameterDefinition.PP) AndAlso
                                                                                                aX.Version.Equals(lNewParameterDefinition.Version) AndAlso
                                                                                                aX.Sequence.Equals(lNewParameterDefinition.Sequence))

            ' The stored row is found by the profile's keys plus PR and Sequence. Its presence,
            ' not the old list, decides between insert and update.
            Dim lItemFromDb = Session.Context.RndvPpPr.FindFast(Session.Context, aParameterProfile.ObjectId.Value, aParameterProfile.ObjectVersion.Value, aParameterProfile.Context, aParameterProfile.CONTEXT_KEY1, aParameterProfile.CONTEXT_KEY2, aParameterProfile.CONTEXT_KEY3, aParameterProfile.CONTEXT_KEY4, aParameterProfile.CONTEXT_KEY5, lNewParameterDefinition.PR, lNewParameterDefinition.Sequence)

            ' Removing the match here is what keeps it out of the delete loop below.
            If lOldParameterDefinition IsNot Nothing Then
                aOldParameterDefinitions.Remove(lOldParameterDefinition)
            End If

            AddOrUpdate(lNewParameterDefinition, lOldParameterDefinition, lItemFromDb, aParameterProfile)
        Next

        ' For each old item left unmatched, the stored row is fetched by its PR and Sequence, and
        ' its attribute list is kept alongside. Old items with no stored row are skipped.
        For Each lParameterDefinition In aOldParameterDefinitions.Select(Function(lOldParameterDefinition1) New With {Key .lItemFromDatabase = Session.Context.RndvPpPr.FindFast(Session.Context, aParameterProfile.ObjectId, aParameterProfile.ObjectVersion, aParameterProfile.Context, aParameterProfile.CONTEXT_KEY1, aParameterProfile.CONTEXT_KEY2, aParameterProfile.CONTEXT_KEY3, aParameterProfile.CONTEXT_KEY4, aParameterProfile.CONTEXT_KEY5, lOldParameterDefinition1.PR, lOldParameterDefinition1.Sequence), .lAttributes = lOldParameterDefinition1.Attributes})
            If lParameterDefinition.lItemFromDatabase IsNot Nothing Then
                ' Spec rows and the delete audit are handled before the row is passed to Remove,
                ' because both read the row and its profile navigation.
                RemoveSpecs(lParameterDefinition.lItemFromDatabase)
                lParameterDefinition.lItemFromDatabase.WHAT = What.PARAMETER_DEFINITION_DELETE.GetDescription()
                AddDescriptionToAudit(lParameterDefinition.lItemFromDatabase)
                Session.Context.RndvPpPr.Remove(lParameterDefinition.lItemFromDatabase)
                If lParameterDefinition.lAttributes IsNot Nothing AndAlso lParameterDefinition.lAttributes.Any Then
                    ' Passing an empty new list against the old attributes lets Attributes.Update
                    ' treat every old attribute as removed.
                    Attributes.Update(New List(Of AttributeDTO), lParameterDefinition.lAttributes.ToList, lParameterDefinition.lItemFromDatabase)
                End If
            End If
        Next
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Counts the stored definitions of one profile version in one context. iD and version must
    ''' hold values, because Value is read inside the query.
    ''' </summary>
    Private Function GetParameterCount(ByVal iD As Decimal?, ByVal version As Decimal?, ByVal context As Decimal, ByVal contextKey1 As String, ByVal contextKey2 As String, ByVal contextKey3 As String, ByVal contextKey4 As String, ByVal contextKey5 As String) As Integer
        Return Session.Context.RndvPpPr.Where(Function(x) x.PP = iD.Value _
                                             AndAlso x.VERSION = version.Value _
                                             AndAlso x.CONTEXT = context _
                                             AndAlso x.CONTEXT_KEY1 = contextKey1 _
                                             AndAlso x.CONTEXT_KEY2 = contextKey2 _
                                             AndAlso x.CONTEXT_KEY3 = contextKey3 _
                                             AndAlso x.CONTEXT_KEY4 = contextKey4 _
                                             AndAlso x.CONTEXT_KEY5 = contextKey5).Count()
    End Function

    ''' <summary>
    ''' Deletes the spec rows tied to this definition's PR and SEQ from the three spec collections
    ''' of its profile. Each collection loses at most its first match, and each removal gets its own
    ''' delete WHAT code and an audit description.
    ''' </summary>
    Private Sub RemoveSpecs(ByVal aRndvPpPr As RnD.Model.EF.RndvPpPr)

        Dim lRndvPpSpa = aRndvPpPr.RndvPp.RndvPpSpa.FirstOrDefault(Function(ix) ix.PR = aRndvPpPr.PR AndAlso ix.SEQ = aRndvPpPr.SEQ)
        If lRndvPpSpa IsNot Nothing Then
            lRndvPpSpa.WHAT = What.SPECIFIC_DEFINITION_DELETE.ToString()
            Specs.AddDescriptionToAudit(lRndvPpSpa)
            aRndvPpPr.RndvPp.RndvPpSpa.Remove(lRndvPpSpa)
        End If

        Dim lRndvPpSpb = aRndvPpPr.RndvPp.RndvPpSpb.FirstOrDefault(Function(ix) ix.PR = aRndvPpPr.PR AndAlso ix.SEQ = aRndvPpPr.SEQ)
        If lRndvPpSpb IsNot Nothing Then
            lRndvPpSpb.WHAT = What.SPECIFIC_PARAMETER_PROFILE_DELETE.ToString()
            Specs.AddDescriptionToAudit(lRndvPpSpb)
            aRndvPpPr.RndvPp.RndvPpSpb.Remove(lRndvPpSpb)
        End If

        Dim lRndvPpSpc = aRndvPpPr.RndvPp.RndvPpSpc.FirstOrDefault(Function(ix) ix.PR = aRndvPpPr.PR AndAlso ix.SEQ = aRndvPpPr.SEQ)
        If lRndvPpSpc IsNot Nothing Then
            lRndvPpSpc.WHAT = What.SPECIFIC_CONTEXT_DELETE.ToString()
            Specs.AddDescriptionToAudit(lRndvPpSpc)
            aRndvPpPr.RndvPp.RndvPpSpc.Remove(lRndvPpSpc)
        End If
    End Sub

    ''' <summary>
    ''' An existing stored row means update; otherwise a new row is created from the DTO.
    ''' </summary>
    Private Sub AddOrUpdate(ByVal aNewParameterDefinition As ParameterProfileParameterDefinitionFullDTO, ByVal aOldParameterDefinition As ParameterProfileParameterDefinitionFullDTO, ByVal aItemFromDb As RnD.Model.EF.RndvPpPr, ByVal aParameterProfile As ParameterProfileFullDTO)

        If aItemFromDb Is Nothing Then
            AddParameterDefinition(aNewParameterDefinition, aParameterProfile)
        Else
            UpdateParameterDefinition(aNewParameterDefinition, aOldParameterDefinition, aItemFromDb)
        End If

    End Sub

    ''' <summary>
    ''' Builds a new row from the DTO. PP, version and the context keys are taken from the profile,
    ''' not from the DTO. Undefined values get defaults before the row is audited and added. After
    ''' that, the DTO's specs and attributes are written, each against an empty old list.
    ''' </summary>
    Private Sub AddParameterDefinition(ByVal aNewParameterDefinition As ParameterProfileParameterDefinitionFullDTO, ByVal aParameterProfile As ParameterProfileFullDTO)

        Dim lNewParameterDefinition = New RnD.Model.EF.RndvPpPr
        CustomMapper.Map(aNewParameterDefinition, lNewParameterDefinition)
        lNewParameterDefinition.PP = aParameterProfile.ObjectId.Value
        lNewParameterDefinition.VERSION = aParameterProfile.ObjectVersion.Value
        lNewParameterDefinition.LAST_CNT = aNewParameterDefinition.LastCount
        lNewParameterDefinition.LAST_SCHED = aNewParameterDefinition.LastScheduled
        lNewParameterDefinition.LAST_VAL = aNewParameterDefinition.LastValue
        ' Defaults applied to new rows: InheritAttributes NotSet becomes No, InvertFrequency
        ' Undefined becomes True, an undefined frequency type becomes Always, an empty IS_PP
        ' becomes "0", and NR_MEASUR 0 becomes 1. For example, a DTO with an undefined frequency
        ' type and 0 measurements is stored as Always with 1 measurement.
        lNewParameterDefinition.INHERIT_AU = If(aNewParameterDefinition.InheritAttributes = ThreeState.NotSet, ThreeState.No, aNewParameterDefinition.InheritAttributes)
        lNewParameterDefinition.INVERT_FREQ = If(lNewParameterDefinition.INVERT_FREQ = NullableBool.Undefined, NullableBool.True, lNewParameterDefinition.INVERT_FREQ)
        lNewParameterDefinition.FREQ_TP = If(lNewParameterDefinition.FREQ_TP = FrequencyType.Undefined, FrequencyType.Always, lNewParameterDefinition.FREQ_TP)
        lNewParameterDefinition.IS_PP = If(Not String.IsNullOrEmpty(lNewParameterDefinition.IS_PP), lNewParameterDefinition.IS_PP, "0")
        lNewParameterDefinition.PR_VERSION = aNewParameterDefinition.PR_Version
        lNewParameterDefinition.CONTEXT = aParameterProfile.Context
        lNewParameterDefinition.CONTEXT_KEY1 = aParameterProfile.CONTEXT_KEY1
        lNewParameterDefinition.CONTEXT_KEY2 = aParameterProfile.CONTEXT_KEY2
        lNewParameterDefinition.CONTEXT_KEY3 = aParameterProfile.CONTEXT_KEY3
        lNewParameterDefinition.CONTEXT_KEY4 = aParameterProfile.CONTEXT_KEY4
        lNewParameterDefinition.CONTEXT_KEY5 = aParameterProfile.CONTEXT_KEY5
        lNewParameterDefinition.NR_MEASUR = If(lNewParameterDefinition.NR_MEASUR = 0, 1, lNewParameterDefinition.NR_MEASUR)
        lNewParameterDefinition.WHAT = What.PARAMETER_DEFINITION_ADD.GetDescription()
        ' Count-based frequencies always get the unit "sc", whatever unit was mapped; other
        ' frequency types keep their mapped unit.
        lNewParameterDefinition.FREQ_UNIT = If(lNewParameterDefinition.FREQ_TP = FrequencyType.CountBased, "sc", lNewParameterDefinition.FREQ_UNIT)

        ' WHAT must be set before this call, because the audit text is built from it.
        AddDescriptionToAudit(lNewParameterDefinition)
        Session.Context.RndvPpPr.AddFast(Session.Context, lNewParameterDefinition)

        If aNewParameterDefinition.Specs IsNot Nothing AndAlso aNewParameterDefinition.Specs.Count > 0 Then
            ' Specs are stamped with this definition's keys first. The empty old list makes
            ' Specs.Update treat every spec as new.
            SetSpecValuesFromParent(aNewParameterDefinition)
            Specs.Update(aNewParameterDefinition.Specs.ToList(), New List(Of SpecSetDTO))
        End If

        If aNewParameterDefinition.Attributes IsNot Nothing AndAlso aNewParameterDefinition.Attributes.Any Then
            Dim lAttributes = aNewParameterDefinition.Attributes.ToList

            For Each lAttribute In lAttributes
                ' Each attribute is tied to the profile's id, version and context keys before
                ' saving.
                lAttribute.ParentId = aParameterProfile.ObjectId.Value
                lAttribute.ParentVersion = aParameterProfile.ObjectVersion.Value

                lAttribute.Context = aParameterProfile.Context
                lAttribute.CONTEXT_KEY1 = aParameterProfile.CONTEXT_KEY1
                lAttribute.CONTEXT_KEY2 = aParameterProfile.CONTEXT_KEY2
                lAttribute.CONTEXT_KEY3 = aParameterProfile.CONTEXT_KEY3
                lAttribute.CONTEXT_KEY4 = aParameterProfile.CONTEXT_KEY4
                lAttribute.CONTEXT_KEY5 = aParameterProfile.CONTEXT_KEY5
            Next

            ' The row just added is looked up again using the DTO's own PP, Version, context keys,
            ' PR and Sequence. This finds it only if those match the values copied from the
            ' profile above.
            Dim lNewParameterDefinitionToSave = Session.Context.RndvPpPr.FindFast(Session.Context, aNewParameterDefinition.PP, aNewParameterDefinition.Version, aNewParameterDefinition.Context, aNewParameterDefinition.CONTEXT_KEY1, aNewParameterDefinition.CONTEXT_KEY2, aNewParameterDefinition.CONTEXT_KEY3, aNewParameterDefinition.CONTEXT_KEY4, aNewParameterDefinition.CONTEXT_KEY5, aNewParameterDefinition.PR, aNewParameterDefinition.Sequence)
            Attributes.Update(lAttributes, New List(Of AttributeDTO), lNewParameterDefinitionToSave)

        End If

    End Sub

    ''' <summary>
    ''' Uses the caller's old DTO as the baseline, or the stored row when there is none. When the
    ''' new DTO differs, changes are written onto the stored row, or a replacement row is created
    ''' when the sequence changed. Attributes and specs are then synchronised, and a change audit is
    ''' written. The attribute, spec and audit steps after the If block run whether or not
    ''' differences were found.
    ''' </summary>
    Private Sub UpdateParameterDefinition(ByVal aNewParameterDefinition As ParameterProfileParameterDefinitionFullDTO, ByVal aOldParameterDefinition As ParameterProfileParameterDefinitionFullDTO, ByVal aItemFromDb As RnD.Model.EF.RndvPpPr)

        Dim lCompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ParameterProfileParameterDefinitionFullDTO))
        Dim oldObj As New ParameterProfileParameterDefinitionFullDTO

        If aOldParameterDefinition IsNot Nothing Then
            oldObj = aOldParameterDefinition
        Else
            CustomMapper.Map(aItemFromDb, oldObj)
        End If

        ' Compares with a comparer configured for this DTO type, unlike the list comparer used in
        ' Update.
        Dim comparisonRes As ComparisonResult = lCompareLogic.Compare(aNewParameterDefinition, oldObj)

        If comparisonRes.Differences.Any Then
            Dim objUpdated As New ParameterProfileParameterDefinitionFullDTO

            ' objUpdated starts from the stored row, so the comparison's differences are applied
            ' to a copy of the database values rather than to the incoming DTO.
            CustomMapper.Map(aItemFromDb, objUpdated)
            comparisonRes.SetObjectDifferenceOnly(objUpdated)
            ' The same defaults as for new rows are applied again on update, for inherit
            ' attributes, invert frequency, IS_PP and number of measurements.
            objUpdated.InheritAttributes = If(aNewParameterDefinition.InheritAttributes = ThreeState.NotSet, ThreeState.No, aNewParameterDefinition.InheritAttributes)
            objUpdated.InvertFrequency = If(aNewParameterDefinition.InvertFrequency = NullableBool.Undefined, NullableBool.True, aNewParameterDefinition.InvertFrequency)
            objUpdated.IsPP = If(Not String.IsNullOrEmpty(objUpdated.IsPP), aItemFromDb.IS_PP, "0")
            objUpdated.NrMeasure = If(objUpdated.NrMeasure = 0, 1, objUpdated.NrMeasure)

            ' Sequence is part of the row's lookup key, so a changed sequence cannot be written in
            ' place. For example, a stored SEQ of 3 with an updated Sequence of 5 removes row 3
            ' and inserts row 5. Sequence must hold a value here.
            If objUpdated.Sequence.Value <> aItemFromDb.SEQ Then 'object was copied can be ditinct objects
                ' Snapshot of the stored row's columns, taken before RemoveFast, so the
                ' replacement starts from the stored values.
                Dim oldParameterDefinitionToInsert = New RnD.Model.EF.RndvPpPr With {
                    .ALLOW_ADD = aItemFromDb.ALLOW_ADD,
                    .DELAY = aItemFromDb.DELAY,
                    .DELAY_UNIT = aItemFromDb.DELAY_UNIT,
                    .FORMAT = aItemFromDb.FORMAT,
                    .FREQ_TP = aItemFromDb.FREQ_TP,
                    .FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "sc", aItemFromDb.FREQ_UNIT),
                    .FREQ_VAL = aItemFromDb.FREQ_VAL,
                    .INHERIT_AU = aItemFromDb.INHERIT_AU,
                    .INVERT_FREQ = aItemFromDb.INVERT_FREQ,
                    .IS_PP = aItemFromDb.IS_PP,
                    .LAST_CNT = aItemFromDb.LAST_CNT,
                    .LAST_SCHED = aItemFromDb.LAST_SCHED,
                    .LAST_VAL = aItemFromDb.LAST_VAL,
                    .MT = aItemFromDb.MT,
                    .MT_NR_MEASUR = aItemFromDb.MT_NR_MEASUR,
                    .MT_VERSION = aItemFromDb.MT_VERSION,
                    .NR_MEASUR = aItemFromDb.NR_MEASUR,
                    .PP = aItemFromDb.PP,
                    .CONTEXT = aItemFromDb.CONTEXT,
                    .CONTEXT_KEY1 = aItemFromDb.CONTEXT_KEY1,
                    .CONTEXT_KEY2 = aItemFromDb.CONTEXT_KEY2,
                    .CONTEXT_KEY3 = aItemFromDb.CONTEXT_KEY3,
                    .CONTEXT_KEY4 = aItemFromDb.CONTEXT_KEY4,
                    .CONTEXT_KEY5 = aItemFromDb.CONTEXT_KEY5,
                    .PR = aItemFromDb.PR,
                    .PR_VERSION = aItemFromDb.PR_VERSION,
                    .UNIT = aItemFromDb.UNIT,
                    .VERSION = aItemFromDb.VERSION
                    }

                ' The removed row is tagged as a change, not a delete.
                aItemFromDb.WHAT = What.PARAMETER_DEFINITION_CHANGE.ToString()
                Session.Context.RndvPpPr.RemoveFast(Session.Context, aItemFromDb)

                ' The updated values, including the new sequence, are laid over the snapshot.
                ' FREQ_UNIT is then recomputed from the stored row's frequency type.
                CustomMapper.Map(objUpdated, oldParameterDefinitionToInsert)
                oldParameterDefinitionToInsert.FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "sc", aItemFromDb.FREQ_UNIT)
                'object was copied can be ditinct objects 'problem for audit insert
                oldParameterDefinitionToInsert.WHAT = What.PARAMETER_DEFINITION_CHANGE.ToString()
                Session.Context.RndvPpPr.AddFast(Session.Context, oldParameterDefinitionToInsert)

            Else
                ' Same sequence: the stored row is updated in place, and a count-based frequency
                ' again forces the unit "sc".
                CustomMapper.Map(objUpdated, aItemFromDb)
                aItemFromDb.FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "sc", aItemFromDb.FREQ_UNIT)
            End If

        End If

        ' Looked up by the new DTO's keys and Sequence. After a sequence change, this finds the
        ' replacement row rather than the removed one.
        Dim lNewParameterDefinitionToSave = Session.Context.RndvPpPr.FindFast(Session.Context, aNewParameterDefinition.PP, aNewParameterDefinition.Version, aNewParameterDefinition.Context, aNewParameterDefinition.CONTEXT_KEY1, aNewParameterDefinition.CONTEXT_KEY2, aNewParameterDefinition.CONTEXT_KEY3, aNewParameterDefinition.CONTEXT_KEY4, aNewParameterDefinition.CONTEXT_KEY5, aNewParameterDefinition.PR, aNewParameterDefinition.Sequence)

        ' Nothing lists on either side are replaced by empty lists, so a missing old DTO makes
        ' every new attribute count as added.
        Attributes.Update(If(aNewParameterDefinition.Attributes IsNot Nothing, aNewParameterDefinition.Attributes.ToList(), New List(Of AttributeDTO)), If(aOldParameterDefinition IsNot Nothing AndAlso aOldParameterDefinition.Attributes IsNot Nothing, aOldParameterDefinition.Attributes.ToList(), New List(Of AttributeDTO)), lNewParameterDefinitionToSave)

        ' Specs are stamped with the parent's current keys before Specs.Update compares them
        ' against the old specs.
        SetSpecValuesFromParent(aNewParameterDefinition)
        Specs.Update(If(aNewParameterDefinition.Specs IsNot Nothing, aNewParameterDefinition.Specs.ToList(), New List(Of SpecSetDTO)), If(aOldParameterDefinition IsNot Nothing AndAlso aOldParameterDefinition.Specs IsNot Nothing, aOldParameterDefinition.Specs.ToList(), New List(Of SpecSetDTO)))

        ' Sets the change code and audit text on the stored row passed in, also in the branch
        ' where that row was handed to RemoveFast.
        aItemFromDb.WHAT = What.PARAMETER_DEFINITION_CHANGE.GetDescription()
        AddDescriptionToAudit(aItemFromDb)

    End Sub

    ''' <summary>
    ''' Copies the definition's PR, PR version, sequence, profile, version and context keys onto
    ''' each of its specs, so specs follow the parent after a sequence or version change. Version
    ''' must hold a value when any spec is present.
    ''' </summary>
    Private Sub SetSpecValuesFromParent(ByVal aNewParameterDefinition As ParameterProfileParameterDefinitionFullDTO)
        If aNewParameterDefinition.Specs IsNot Nothing Then
            For Each lSpec In aNewParameterDefinition.Specs
                lSpec.ParameterDefinition = aNewParameterDefinition.PR
                lSpec.ParameterDefinitionVersion = aNewParameterDefinition.PR_Version
                lSpec.Sequence = aNewParameterDefinition.Sequence
                lSpec.ParameterProfile = aNewParameterDefinition.PP
                lSpec.Version = aNewParameterDefinition.Version.Value
                lSpec.CONTEXT_KEY1 = aNewParameterDefinition.CONTEXT_KEY1
                lSpec.CONTEXT_KEY2 = aNewParameterDefinition.CONTEXT_KEY2
                lSpec.CONTEXT_KEY3 = aNewParameterDefinition.CONTEXT_KEY3
                lSpec.CONTEXT_KEY4 = aNewParameterDefinition.CONTEXT_KEY4
                lSpec.CONTEXT_KEY5 = aNewParameterDefinition.CONTEXT_KEY5
                lSpec.Context = aNewParameterDefinition.Context
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the profile row for the given keys, or throws a BusinessException whose message is
    ''' formatted with the version and the five context keys.
    ''' </summary>
    Private Function GetParameterProfile(ByVal aParameterProfileId As Decimal?, ByVal aVersion As Decimal?, ByVal aContext As Decimal, ByVal aKey1 As String, ByVal aKey2 As String, ByVal aKey3 As String, ByVal aKey4 As String, ByVal aKey5 As String) As RnD.Model.EF.RndvPp

        Dim lParameterProfile = Session.Context.RndvPp.FindFast(Session.Context, aParameterProfileId, aVersion, aContext, aKey1, aKey2, aKey3, aKey4, aKey5)

        If lParameterProfile Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("ParameterProfileWithKeys"), aVersion, aKey1, aKey2, aKey3, aKey4, aKey5))
        End If

        Return lParameterProfile
    End Function

    ''' <summary>
    ''' Builds the audit description for a definition row from its current WHAT code and the
    ''' referenced parameter's short description. The description comes from the navigable
    ''' reference, or else from the first RndvPr with the same PR. When neither exists, it throws
    ''' InconsistencyException.
    ''' </summary>
    Private Sub AddDescriptionToAudit(ByVal aPpPr As RnD.Model.EF.RndvPpPr)
        Dim lPR As RnD.Model.EF.RndvPr

        Dim lPrShortDescr As String

        lPR = New NavigableRndvPpPr(Session, aPpPr, True).RndvPr
        If lPR Is Nothing Then
            Dim lPrModel = Session.Context.RndvPr.FirstOrDefault(Function(x) x.PR = aPpPr.PR)
            If lPrModel Is Nothing Then
                Throw New InconsistencyException(String.Format(GetTranslatedException("ParameterDefReferencedPp")))
            Else
                lPrShortDescr = lPrModel.SHORT_DESC
            End If
        Else
            lPrShortDescr = lPR.SHORT_DESC
        End If

        Dim lOtherInfo = New Dictionary(Of String, Object)
        ' The short description is passed to the audit under the key "PR_SHORT_DESC".
        lOtherInfo.Add("PR_SHORT_DESC", lPrShortDescr)
        SetAuditWhatDescription(aPpPr, aPpPr.WHAT, Session, Nothing, lOtherInfo)

    End Sub

#End Region

#Region "Local Properties"

    ''' <summary>
    ''' Created on first use and reused afterwards, sharing this object's Session.
    ''' </summary>
    Private ReadOnly Property Attributes As ParameterProfileParameterDefinitionAttributes
        Get
            If mParameterProfileParameterDefinitionAttributes Is Nothing Then
                mParameterProfileParameterDefinitionAttributes = New ParameterProfileParameterDefinitionAttributes(Session)
            End If
            Return mParameterProfileParameterDefinitionAttributes
        End Get
    End Property

    ''' <summary>
    ''' Created on first use and reused afterwards, sharing this object's Session, and used both for
    ''' reading spec headers and for saving or deleting specs.
    ''' </summary>
    Private ReadOnly Property Specs As ParameterProfileParameterDefinitionSpecs
        Get
            If mParameterProfileParameterDefinitionSpecs Is Nothing Then
                mParameterProfileParameterDefinitionSpecs = New ParameterProfileParameterDefinitionSpecs(Session)
            End If
            Return mParameterProfileParameterDefinitionSpecs
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Backing field for Specs, Nothing until the property is first read.
    ''' </summary>
    Private mParameterProfileParameterDefinitionSpecs As ParameterProfileParameterDefinitionSpecs
    ''' <summary>
    ''' Backing field for Attributes, Nothing until the property is first read.
    ''' </summary>
    Private mParameterProfileParameterDefinitionAttributes As ParameterProfileParameterDefinitionAttributes
End Class
End Namespace
