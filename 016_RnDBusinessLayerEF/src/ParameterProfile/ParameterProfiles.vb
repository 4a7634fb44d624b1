' Reads and writes parameter profiles through the Entity Framework context held by the session.
' GetHeader, GetFull and GetParameterProfilesParameterDefinitions project only active RndvPp rows
' to DTOs, while GetHeaders and GetHeadersAttributes read all rows. UpdateParameterProfile is the
' write entry point: it checks context keys and PR/MT pairs, then treats the incoming DTO as a new
' profile, a copy under different context keys, or an edit of the existing row. It writes the
' profile row through UpdateParameterProfileRecord and InsertParameterProfile, then updates access
' rights, attributes, parameter definitions and translations in that order. Those child updates go
' through lazily created helper objects that all share this session.
#Region "Imports"

Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports System.Web.Http.OData.Query
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ContextKeys
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Parameter
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ExtensionMethods

#End Region

Namespace ParameterProfile

''' <summary>
''' Business object for parameter profiles. Every query and helper goes through the inherited
''' Session, so all reads and staged changes share one context.
''' </summary>
Public Class ParameterProfiles

    Inherits BusinessObject
    Implements IParameterProfiles

    ''' <summary>
    ''' Backing fields for the lazily created helpers below. Each stays Nothing until its property
    ''' is first read, and is then reused for the life of this instance.
    ''' </summary>
    Private mParameterProfileParameterDefinitions As ParameterProfileParameterDefinitions
    Private mContextKey As ContextKey
    Private mParameterProfileAttributes As ParameterProfileAttributes
    Private mParameterProfileAccessRights As ParameterProfileAccessRights
    Private mParameterProfileParameterDefinitionSpecs As ParameterProfileParameterDefinitionSpecs
    Private mParameterProfileParameterDefinitionAttributes As ParameterProfileParameterDefinitionAttributes

    ''' <summary>
    ''' The session passed here is stored by the base class and is later handed to every helper and
    ''' query in this class.
    ''' </summary>
    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

#Region "IParameterProfiles Implementation"

    ''' <summary>
    ''' Creates the helper on first access with the same session, so its changes are staged in the
    ''' same context as the profile row.
    ''' </summary>
    Private ReadOnly Property ParameterDefinitions As ParameterProfileParameterDefinitions
        Get
            If mParameterProfileParameterDefinitions Is Nothing Then
                mParameterProfileParameterDefinitions = New ParameterProfileParameterDefinitions(Session)
            End If
            Return mParameterProfileParameterDefinitions
        End Get
    End Property

    ''' <summary>
    ''' Supplies the mandatory context key check used by UpdateParameterProfile whenever the
    ''' profile's Context is greater than zero.
    ''' </summary>
    Private ReadOnly Property ContextKeys As ContextKey
        Get
            If mContextKey Is Nothing Then
                mContextKey = New ContextKey(Session)
            End If
            Return mContextKey
        End Get
    End Property

    Private ReadOnly Property Attributes As ParameterProfileAttributes
        Get
            If mParameterProfileAttributes Is Nothing Then
                mParameterProfileAttributes = New ParameterProfileAttributes(Session)
            End If
            Return mParameterProfileAttributes
        End Get
    End Property

    Private ReadOnly Property AccessRights As ParameterProfileAccessRights
        Get
            If mParameterProfileAccessRights Is Nothing Then
                mParameterProfileAccessRights = New ParameterProfileAccessRights(Session)
            End If
            Return mParameterProfileAccessRights
        End Get
    End Property

    Private ReadOnly Property ParameterProfileParameterDefinitionSpecs As ParameterProfileParameterDefinitionSpecs
        Get
            If mParameterProfileParameterDefinitionSpecs Is Nothing Then
                mParameterProfileParameterDefinitionSpecs = New ParameterProfileParameterDefinitionSpecs(Session)
            End If
            Return mParameterProfileParameterDefinitionSpecs
        End Get
    End Property

    Private ReadOnly Property ParameterProfileParameterDefinitionAttributes As ParameterProfileParameterDefinitionAttributes
        Get
            If mParameterProfileParameterDefinitionAttributes Is Nothing Then
                mParameterProfileParameterDefinitionAttributes = New ParameterProfileParameterDefinitionAttributes(Session)
            End If
            Return mParameterProfileParameterDefinitionAttributes
        End Get
    End Property

    ''' <summary>
    ''' ToList runs the query at once, so the returned IQueryable is an in-memory sequence. Any
    ''' further operators a caller adds run in memory, not in the database.
    ''' </summary>
    Friend Function GetHeader() As IQueryable(Of ParameterProfileHeaderDTO) _
        Implements IParameterProfiles.GetHeader
        Dim lReturn As IQueryable(Of ParameterProfileHeaderDTO)
        With Session.Context
            Dim lRndPp = .RndvPp

            ' Filter only the active
            lReturn = lRndPp.Where(Function(lUvpp) lUvpp.ACTIVE = NullableBool.True).Select(CustomMapper.RndvPp_Dto).ToList().AsQueryable
        End With
        Return lReturn
    End Function

    ''' <summary>
    ''' When oqp is Nothing, the unfiltered projection is returned as a deferred query without
    ''' AsNoTracking. Otherwise ApplyTo applies the OData filter, ordering and paging to the
    ''' projection first.
    ''' </summary>
    Friend Function GetHeaders(oqp As ODataQueryOptions(Of ParameterProfileFullDTO)) As IQueryable(Of ParameterProfileFullDTO) _
        Implements IParameterProfiles.GetHeaders

        With Session.Context

            Dim lReturnAll = .RndvPp.Select(CustomMapper.RndvPp_Dto)
            If oqp Is Nothing Then
                Return lReturnAll
            End If
            Dim lFilteredQuery = oqp.ApplyTo(lReturnAll.AsQueryable)
            Return lFilteredQuery.AsNoTracking.AsQueryable

        End With

    End Function

    ''' <summary>
    ''' Loads every profile, active or not, together with its attribute links, and returns full DTOs
    ''' built by the compiled mapper.
    ''' </summary>
    Friend Function GetHeadersAttributes() As IQueryable(Of ParameterProfileFullDTO) _
        Implements IParameterProfiles.GetHeadersAttributes

        With Session.Context
            Dim lPPTemp = .RndvPp.Include(String.Format("{0}", GetPropertyName(Of RndvPp, ICollection(Of RndvPpAu))(Function(x) x.RndvPpAu))) _
                                 .Select(Function(lUvpp) lUvpp)
            ' Links whose AU_VERSION is -1 get their RndvAu set to the active attribute with the
            ' same AU. Other links keep whatever the Include loaded.
            For Each lRndvPp In lPPTemp
                For Each lRndvPpAu In lRndvPp.RndvPpAu
                    If lRndvPpAu.AU_VERSION = -1 Then
                        ' Entities already held in the context's Local cache are checked first,
                        ' and the database is only queried when none matches. SingleOrDefault
                        ' throws if more than one active row shares the AU.
                        Dim lRndvAu = .RndvAu.Local.SingleOrDefault(Function(x) x.AU = lRndvPpAu.AU AndAlso x.ACTIVE = NullableBool.True)
                        If lRndvAu Is Nothing Then
                            lRndvAu = .RndvAu.Where(Function(x) x.AU = lRndvPpAu.AU AndAlso x.ACTIVE = NullableBool.True).SingleOrDefault
                        End If
                        lRndvPpAu.RndvAu = lRndvAu
                    End If
                Next
            Next
            Return lPPTemp.Select(CustomMapper.RndvPp_FullDtoCompiled).AsQueryable
        End With
    End Function

    ''' <summary>
    ''' Materializes the active profiles first and then fills each one's ParameterDefinitions with
    ''' its own GetFullRelations call. This means one extra round of queries per profile, using the
    ''' profile's id, version and five context keys.
    ''' </summary>
    Friend Function GetFull() As IQueryable(Of ParameterProfileFullDTO) _
        Implements IParameterProfiles.GetFull
        Dim ParameterProfiles As List(Of ParameterProfileFullDTO)
        With Session.Context
            ParameterProfiles = .RndvPp.Where(Function(lUvpp) lUvpp.ACTIVE = NullableBool.True).Select(CustomMapper.RndvPp_FullDto).ToList
            For Each lParameterProfile In ParameterProfiles
                ' A fresh ParameterProfileParameterDefinitions is created on each pass here
                ' instead of the cached ParameterDefinitions property.
                lParameterProfile.ParameterDefinitions = New ParameterProfileParameterDefinitions(Session).GetFullRelations(lParameterProfile.ObjectId, lParameterProfile.ObjectVersion, lParameterProfile.Context, lParameterProfile.CONTEXT_KEY1, lParameterProfile.CONTEXT_KEY2, lParameterProfile.CONTEXT_KEY3, lParameterProfile.CONTEXT_KEY4, lParameterProfile.CONTEXT_KEY5, False)
            Next
            Return ParameterProfiles.AsQueryable

        End With
    End Function

    ''' <summary>
    ''' Materializes the whole result before returning, so callers receive an in-memory sequence.
    ''' </summary>
    Friend Function GetParameterProfilesParameterDefinitions() As IQueryable(Of ParameterProfileFullDTO) _
    Implements IParameterProfiles.GetParameterProfilesParameterDefinitions
        'Populate all possible PpPr combinations. This can be very slow.
        Return GetAllPossibleParameterProfiles().ToList.AsQueryable
    End Function

    ''' <summary>
    ''' Decides whether the incoming DTO must become a new row or an edit of the old one, then
    ''' writes the row and its children. lIsAllowedToInsert records an insert, and it makes every
    ''' later child update receive an empty old list.
    ''' </summary>
    Friend Sub UpdateParameterProfile(aNewParameterProfile As ParameterProfileFullDTO, aOldParameterProfile As ParameterProfileFullDTO) _
        Implements IParameterProfiles.UpdateParameterProfile
        Dim lIsAllowedToInsert As Boolean = False
        Dim lCompareLogic As CompareLogic
        lCompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ParameterProfileFullDTO))
        ' Captured before any of the checks below run. The ElseIf branch further down relies on
        ' this stored result.
        Dim lConextKeysChanged = aNewParameterProfile.CompareContextKeys(aOldParameterProfile)
        ' Check parent entity
        If aNewParameterProfile.Context > 0 Then
            ContextKeys.MandatoryContextKeyCheck(aNewParameterProfile.Context, aNewParameterProfile)
        End If

        ' Runs before any branch, so a repeated PR/MT pair rejects the whole update, new profile
        ' or not.
        CheckPrMtBridgeDuplicates(aNewParameterProfile)
        'Searching for the new Parameter Profile
        If aNewParameterProfile.ObjectVersion.Value.Equals(1D) AndAlso aNewParameterProfile.ObjectId.Value.Equals(0D) Then
            TryPopulateSpecsAndAttributes(aNewParameterProfile, aOldParameterProfile)
            ' Get new ID
            aNewParameterProfile.ObjectId = SequenceGenerator.GetSequence(Of RndvPp)()

            ' If we inserted new version, then reset last count status
            ResetAssignmentFrequencyCounters(aNewParameterProfile.ParameterDefinitions)
            lIsAllowedToInsert = True
        ElseIf Not lConextKeysChanged Then ' DO NOT USE aNewParameterProgile.CompareContextKeys(aOldParampeterProfile) because aOldParameterProfile will have values populated from old aNewParameterProfile with new CONTEXT, CONTEXT_KEY_1, CONTEXT_KEY_2, CONTEXT_KEY_3, CONTEXT_KEY_4, CONTEXT_KEY_5 instead of old ones
            ' This branch runs when CompareContextKeys returned False. If a row already exists
            ' under the new id, version and context keys, a BusinessException is raised, with the
            ' context description and the five keys as format arguments.
            TryPopulateSpecsAndAttributes(aNewParameterProfile, aOldParameterProfile)
            If Session.Context.RndvPp.FindFast(Session.Context, aNewParameterProfile.ObjectId, aNewParameterProfile.ObjectVersion, aNewParameterProfile.Context, aNewParameterProfile.CONTEXT_KEY1, aNewParameterProfile.CONTEXT_KEY2, aNewParameterProfile.CONTEXT_KEY3, aNewParameterProfile.CONTEXT_KEY4, aNewParameterProfile.CONTEXT_KEY5) IsNot Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("ParameterProfileItem"), New Object() {aNewParameterProfile.ContextDescription, aNewParameterProfile.CONTEXT_KEY1, aNewParameterProfile.CONTEXT_KEY2, aNewParameterProfile.CONTEXT_KEY3, aNewParameterProfile.CONTEXT_KEY4, aNewParameterProfile.CONTEXT_KEY5}))
            End If

            ' If we inserted new version, then reset last count status
            ResetAssignmentFrequencyCounters(aNewParameterProfile.ParameterDefinitions)
            lIsAllowedToInsert = True
        End If


        ' Only plain edits of an existing row reach this guard. It reads ALLOW_MODIFY and AR from
        ' the old row, matched by the old DTO's id, version and context keys.
        If Not lIsAllowedToInsert Then
            ' Update the existing one if it's the same version
            With Session.Context
                Dim PPQuery = .RndvPp.Where(Function(lPpOld) _
                                                lPpOld.PP = aOldParameterProfile.ObjectId AndAlso _
                                                lPpOld.VERSION = aOldParameterProfile.ObjectVersion AndAlso _
                                                lPpOld.CONTEXT = aOldParameterProfile.Context AndAlso _
                                                lPpOld.CONTEXT_KEY1 = aOldParameterProfile.CONTEXT_KEY1 AndAlso _
                                                lPpOld.CONTEXT_KEY2 = aOldParameterProfile.CONTEXT_KEY2 AndAlso _
                                                lPpOld.CONTEXT_KEY3 = aOldParameterProfile.CONTEXT_KEY3 AndAlso _
                                                lPpOld.CONTEXT_KEY4 = aOldParameterProfile.CONTEXT_KEY4 AndAlso _
                                                lPpOld.CONTEXT_KEY5 = aOldParameterProfile.CONTEXT_KEY5).Select(Function(lPpOld) New HasComputedAllowModify With {.StatusAllowModify = lPpOld.ALLOW_MODIFY, .AccessRight = lPpOld.AR}).SingleOrDefault
                ' For a row that cannot be modified, a Read access right still allows a
                ' translation-only change: translations are saved and nothing else runs. Any other
                ' case throws ReadOnlyItem. A missing old row skips the guard.
                If PPQuery IsNot Nothing AndAlso PPQuery.AllowModify <> AllowModify.Yes Then
                    If PPQuery.AccessRight = Global.RnD.Common.Enums.AccessRight.Read AndAlso lCompareLogic.Compare(aNewParameterProfile.Translations, aOldParameterProfile.Translations).Differences.Any() Then
                        MultiLanguage.UpdateTranslations(aNewParameterProfile)
                        Exit Sub
                    Else
                        Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                    End If
                End If
            End With
        End If
        ' The full DTO comparison drives UpdateParameterProfileRecord. When nothing differs, the
        ' row is left alone but the child collections below are still reconciled.
        Dim lResult = lCompareLogic.Compare(aNewParameterProfile, aOldParameterProfile)

        If lResult.Differences.Any Then
            UpdateParameterProfileRecord(aNewParameterProfile, lResult, aOldParameterProfile)
        End If

        ' Null collections become empty lists. On insert, the old access rights are replaced by an
        ' empty list, so the new row's rights are not compared with the old version's.
        AccessRights.Update(If(aNewParameterProfile.AccessRights, New List(Of AccessRightDTO)), If(aOldParameterProfile.AccessRights IsNot Nothing AndAlso Not lIsAllowedToInsert, aOldParameterProfile.AccessRights, New List(Of AccessRightDTO)), aNewParameterProfile)
        ' Looked up after the record update so Attributes.Update receives the row stored under the
        ' new id, version and context keys.
        Dim lPpCurrent = Session.Context.RndvPp.FindFast(Session.Context, aNewParameterProfile.ObjectId, aNewParameterProfile.ObjectVersion, aNewParameterProfile.Context, aNewParameterProfile.CONTEXT_KEY1, aNewParameterProfile.CONTEXT_KEY2, aNewParameterProfile.CONTEXT_KEY3, aNewParameterProfile.CONTEXT_KEY4, aNewParameterProfile.CONTEXT_KEY5)


        Attributes.Update(If(aNewParameterProfile.Attributes IsNot Nothing, aNewParameterProfile.Attributes.ToList, New List(Of AttributeDTO)), If(aOldParameterProfile.Attributes IsNot Nothing AndAlso Not lIsAllowedToInsert, aOldParameterProfile.Attributes.ToList, New List(Of AttributeDTO)), lPpCurrent)
        ' Must run before ParameterDefinitions.Update, so each child carries the parent's final
        ' id, version and context keys, including an id just taken from the sequence.
        SetValuesFromParent(aNewParameterProfile)

        ParameterDefinitions.Update(If(aNewParameterProfile.ParameterDefinitions IsNot Nothing, aNewParameterProfile.ParameterDefinitions.ToList, New List(Of ParameterProfileParameterDefinitionFullDTO)), If(aOldParameterProfile.ParameterDefinitions IsNot Nothing AndAlso Not lIsAllowedToInsert, aOldParameterProfile.ParameterDefinitions.ToList, New List(Of ParameterProfileParameterDefinitionFullDTO)), aNewParameterProfile)
        MultiLanguage.UpdateTranslations(aNewParameterProfile)
        Exit Sub
    End Sub

#End Region

#Region "Private Functions"

    '   Return All Possible Parameter Profile Parameter Definitions
    Private Function GetAllPossibleParameterProfiles() As IEnumerable(Of ParameterProfileFullDTO)
        ' Same active filter and mapping as GetFull, but without loading the parameter definitions
        ' of each profile.
        Return Session.Context.RndvPp.Where(Function(lUvpp) lUvpp.ACTIVE = NullableBool.True).Select(CustomMapper.RndvPp_FullDto).ToList
    End Function

    ' Validate that no duplicates are available in NEW relations of Parameter Profile
    ' Check with NEW values - PpPrMtBridge (Parameter Profile - MT - PR unique bridge values)
    Private Sub CheckPrMtBridgeDuplicates(aParameterProfile As ParameterProfileFullDTO)
        ' A profile without parameter definitions passes unchecked.
        Dim lPpPrs = aParameterProfile.ParameterDefinitions
        If lPpPrs Is Nothing OrElse lPpPrs.Count = 0 Then Exit Sub
        ' Maps each PR to the set of MT values already seen with it. For example, with (PR 5, MT
        ' 7), (PR 5, MT 8), (PR 5, MT 7), the third entry finds 7 in PR 5's set and throws
        ' SamePpPrMtBridge.
        Dim lPpPrMtRelations As New Dictionary(Of Decimal, HashSet(Of Decimal))
        For Each lPpPrDto In lPpPrs
            ' Definitions with no MT are ignored. When MT is set, PR.Value is read directly and
            ' throws if PR is Nothing.
            If lPpPrDto.MT IsNot Nothing Then
                Dim lPr = lPpPrDto.PR.Value
                Dim lMt = lPpPrDto.MT.Value
                Dim lHashSet As HashSet(Of Decimal)
                If lPpPrMtRelations.TryGetValue(lPr, lHashSet) Then
                    If lHashSet.Contains(lMt) Then
                        Throw New BusinessException(GetTranslatedException("SamePpPrMtBridge"))
                    Else
                        lHashSet.Add(lMt)
                    End If
                Else
                    ' The starting capacity of 25 only presizes the set; it places no limit on how
                    ' many MT values one PR can collect.
                    Dim lChangesPerPrHashSet = New HashSet(Of Decimal)(25)
                    lChangesPerPrHashSet.Add(lMt)
                    lPpPrMtRelations.Add(lPr, lChangesPerPrHashSet)
                End If
            End If
        Next lPpPrDto
    End Sub

    ''' <summary>
    ''' Fills gaps in the incoming definitions from stored rows. It does nothing when either DTO or
    ''' the definition list is Nothing.
    ''' </summary>
    Private Sub TryPopulateSpecsAndAttributes(aNewParameterProfile As ParameterProfileFullDTO, aOldParampeterProfile As ParameterProfileFullDTO)
        If aNewParameterProfile Is Nothing OrElse aOldParampeterProfile Is Nothing OrElse aNewParameterProfile.ParameterDefinitions Is Nothing Then Exit Sub
        For Each lParameterProfileParameterDefinitionFullDTO In aNewParameterProfile.ParameterDefinitions
            If lParameterProfileParameterDefinitionFullDTO.Specs IsNot Nothing Then

                Dim lSpecs = lParameterProfileParameterDefinitionFullDTO.Specs.ToList()

                'Spec exists in the incoming dto
                If lSpecs.Count = 1 Then

                    'Add default spec
                    lSpecs.AddRange(ParameterProfileParameterDefinitionSpecs.GetHeaders(lParameterProfileParameterDefinitionFullDTO.PP, lParameterProfileParameterDefinitionFullDTO.Version, aOldParampeterProfile.Context, aOldParampeterProfile.CONTEXT_KEY1, aOldParampeterProfile.CONTEXT_KEY2, aOldParampeterProfile.CONTEXT_KEY3, aOldParampeterProfile.CONTEXT_KEY4, aOldParampeterProfile.CONTEXT_KEY5, lParameterProfileParameterDefinitionFullDTO.PR, lParameterProfileParameterDefinitionFullDTO.Sequence).Skip(1).ToList)
                End If

                lParameterProfileParameterDefinitionFullDTO.Specs = lSpecs
            End If
            ' An empty but non-null attribute list is replaced by the stored attributes for the
            ' same definition. A Nothing list is left as it is.
            If lParameterProfileParameterDefinitionFullDTO.Attributes IsNot Nothing AndAlso Not lParameterProfileParameterDefinitionFullDTO.Attributes.Any() Then
                lParameterProfileParameterDefinitionFullDTO.Attributes = ParameterProfileParameterDefinitionAttributes.GetHeaders(lParameterProfileParameterDefinitionFullDTO.PP, lParameterProfileParameterDefinitionFullDTO.Version, aOldParampeterProfile.Context, aOldParampeterProfile.CONTEXT_KEY1, aOldParampeterProfile.CONTEXT_KEY2, aOldParampeterProfile.CONTEXT_KEY3, aOldParampeterProfile.CONTEXT_KEY4, aOldParampeterProfile.CONTEXT_KEY5, lParameterProfileParameterDefinitionFullDTO.PR, lParameterProfileParameterDefinitionFullDTO.PR_Version, lParameterProfileParameterDefinitionFullDTO.Sequence)
            End If
        Next
    End Sub

    ' When Parent Parameter Profile Context, Context Key 1-5 Change, update Children
    Private Sub SetValuesFromParent(aNewParameterProfile As ParameterProfileFullDTO)
        ' Also copies PP and Version, not only the context fields, so children follow a newly
        ' assigned id or version.
        If aNewParameterProfile.ParameterDefinitions IsNot Nothing Then
            For Each lParameterDefinition In aNewParameterProfile.ParameterDefinitions
                lParameterDefinition.Context = aNewParameterProfile.Context
                lParameterDefinition.PP = aNewParameterProfile.ObjectId
                lParameterDefinition.Version = aNewParameterProfile.ObjectVersion
                lParameterDefinition.CONTEXT_KEY1 = aNewParameterProfile.CONTEXT_KEY1
                lParameterDefinition.CONTEXT_KEY2 = aNewParameterProfile.CONTEXT_KEY2
                lParameterDefinition.CONTEXT_KEY3 = aNewParameterProfile.CONTEXT_KEY3
                lParameterDefinition.CONTEXT_KEY4 = aNewParameterProfile.CONTEXT_KEY4
                lParameterDefinition.CONTEXT_KEY5 = aNewParameterProfile.CONTEXT_KEY5
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a new RndvPp from the DTO, sets defaults and audit data, resolves its PP from rows
    ''' with the same SHORT_DESC, and adds it to the current context.
    ''' </summary>
    Friend Sub InsertParameterProfile(aNewParameterProfileDto As ParameterProfileFullDTO, _
                               Optional aBaseEntityVersion As Decimal? = Nothing, _
                               Optional aOldParameterProfileDto As ParameterProfileFullDTO = Nothing)
        Dim lNewRndPpForCreation = New RndvPp
        Dim lEmptyRndPp As New RndvPp
        CustomMapper.Map(aNewParameterProfileDto, lNewRndPpForCreation)
        ' increase version only if this is not a translation insert and if we are not inserting new parameter proifles due to Classification change or Standalone insert
        If Not aBaseEntityVersion.HasValue AndAlso ((aOldParameterProfileDto Is Nothing) Or (aOldParameterProfileDto IsNot Nothing AndAlso Not aNewParameterProfileDto.CompareContextKeys(aOldParameterProfileDto))) Then
            ' this is new insert increate version to 1
            lNewRndPpForCreation.VERSION = 1
            aNewParameterProfileDto.ObjectVersion = 1
        End If

        ' The status values ALLOW_MODIFY and ACTIVE are copied from the RndvSs row whose SS is
        ' 1000003. Single throws if that row is missing or duplicated.
        Dim lRndvSs = Session.Context.RndvSs.Where(Function(lSs) lSs.SS = 1000003).Select(Function(lSs) lSs).Single()
        lNewRndPpForCreation.ALLOW_MODIFY = lRndvSs.ALLOW_MODIFY
        lNewRndPpForCreation.ACTIVE = lRndvSs.ACTIVE
        lNewRndPpForCreation.SS = 1000003

        ' Set not nullable properties
        lNewRndPpForCreation.ALLOW_ANY_PR = If(aNewParameterProfileDto.AllowAnyParameter = NullableBool.Undefined, NullableBool.False, aNewParameterProfileDto.AllowAnyParameter)
        lNewRndPpForCreation.CONTEXT = aNewParameterProfileDto.Context
        lNewRndPpForCreation.CONTEXT_KEY1 = aNewParameterProfileDto.CONTEXT_KEY1
        lNewRndPpForCreation.CONTEXT_KEY2 = aNewParameterProfileDto.CONTEXT_KEY2
        lNewRndPpForCreation.CONTEXT_KEY3 = aNewParameterProfileDto.CONTEXT_KEY3
        lNewRndPpForCreation.CONTEXT_KEY4 = aNewParameterProfileDto.CONTEXT_KEY4
        lNewRndPpForCreation.CONTEXT_KEY5 = aNewParameterProfileDto.CONTEXT_KEY5
        lNewRndPpForCreation.CONFIRM_ASSIGN = If(aNewParameterProfileDto.ConfirmAssignment = NullableBool.Undefined, NullableBool.False, aNewParameterProfileDto.ConfirmAssignment)
        ' LC and SC_LC keep their mapped values and fall back to 1000006 only when Nothing. Their
        ' versions are then read with GetActiveVersion.
        lNewRndPpForCreation.LC = If(lNewRndPpForCreation.LC, 1000006)
        lNewRndPpForCreation.SC_LC = If(lNewRndPpForCreation.SC_LC, 1000006)

        Dim lLVersion = VersionValidator.GetActiveVersion(Of RndvLc)(lNewRndPpForCreation.LC, -1)
        Dim lScLcVersion = VersionValidator.GetActiveVersion(Of RndvLc)(lNewRndPpForCreation.SC_LC, -1)

        lNewRndPpForCreation.LC_VERSION = lLVersion
        lNewRndPpForCreation.SC_LC_VERSION = lScLcVersion

        lNewRndPpForCreation.INHERIT_AU = If(aNewParameterProfileDto.InheritAttribute = ThreeState.NotSet, ThreeState.NotSpecified, aNewParameterProfileDto.InheritAttribute)
        lNewRndPpForCreation.NEVER_CREATE_METHODS = NullableBool.False

        ' Set WHAT and HistoricalDate in case of insert new version because of updated translations
        If aBaseEntityVersion IsNot Nothing Then
            Dim lAdditionalProperties As New Dictionary(Of String, Object)()
            lAdditionalProperties.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription, aBaseEntityVersion)
            lNewRndPpForCreation.SetAuditWhatDescription(What.UpdateByTranslation.GetDescription, Session, Nothing, lAdditionalProperties)
        End If
        ' Set WHAT and HistoricalDate in case of insert new version because of change classification or standalone insert new version
        If aOldParameterProfileDto Is Nothing Then
            lNewRndPpForCreation.WHAT = What.StandaloneInsert.ToString
        Else
            ' With an old DTO, lEmptyRndPp is filled from it so the audit description has a
            ' previous state. The WHAT value depends on whether CompareContextKeys returns False
            ' or True.
            If Not aNewParameterProfileDto.CompareContextKeys(aOldParameterProfileDto) Then
                CustomMapper.Map(aOldParameterProfileDto, lEmptyRndPp)
                lNewRndPpForCreation.WHAT = What.UpdateByClassificationSystemChange.ToString
                Dim lContext = Session.Context.RndvContext.FindFast(Session.Context, lNewRndPpForCreation.CONTEXT)
                Dim lAdditionalProperties As New Dictionary(Of String, Object)
                lAdditionalProperties.Add("CONTEXT_DESC", If(lContext Is Nothing, "", lContext.DESCRIPTION))
                lNewRndPpForCreation.SetAuditWhatDescription(lNewRndPpForCreation.WHAT, Session, lEmptyRndPp, lAdditionalProperties)
            Else
                CustomMapper.Map(aOldParameterProfileDto, lEmptyRndPp)
                lNewRndPpForCreation.WHAT = What.UpdateByMenuItem.ToString
                Dim lContext = Session.Context.RndvContext.FindFast(Session.Context, lNewRndPpForCreation.CONTEXT)
                Dim lAdditionalProperties As New Dictionary(Of String, Object)
                lAdditionalProperties.Add("CONTEXT_DESC", If(lContext Is Nothing, "", lContext.DESCRIPTION))
                lNewRndPpForCreation.SetAuditWhatDescription(lNewRndPpForCreation.WHAT, Session, lEmptyRndPp, lAdditionalProperties)
            End If
        End If

        ' The short description checks are queried through a second session created from the
        ' current one, and it is disposed once the checks finish.
        Using lNewDatabaseSession = SessionFactoryLocator.Factory.Create(Session)
            ' Check that there are no duplicates
            Dim lParameterProfilesOfSameShortDescs = lNewDatabaseSession.Context.RndvPp.Where(Function(lPp) lPp.SHORT_DESC = lNewRndPpForCreation.SHORT_DESC AndAlso lPp.PP <> lNewRndPpForCreation.PP AndAlso lPp.CONTEXT = aNewParameterProfileDto.Context AndAlso lPp.CONTEXT_KEY1 = aNewParameterProfileDto.CONTEXT_KEY1 AndAlso lPp.CONTEXT_KEY2 = aNewParameterProfileDto.CONTEXT_KEY2 AndAlso lPp.CONTEXT_KEY3 = aNewParameterProfileDto.CONTEXT_KEY3 AndAlso lPp.CONTEXT_KEY4 = aNewParameterProfileDto.CONTEXT_KEY4 AndAlso lPp.CONTEXT_KEY5 = aNewParameterProfileDto.CONTEXT_KEY5)
            If lParameterProfilesOfSameShortDescs.Select(Function(lPp) lPp).ToList().Any() Then
                Throw New BusinessException("An object with the same short description already exists.")
            End If

            'Check if a Parameter Profile with the same SHORT_DESC exists. If this is a translation the PP will be found
            'and we will find the ID of the entry we want to translate
            Dim lParameterProfilesOfSameShortDescsCCK = lNewDatabaseSession.Context.RndvPp.Where(Function(lParamp) lParamp.SHORT_DESC = lNewRndPpForCreation.SHORT_DESC)
            Dim lParameterProfilesOfSameShortDescCCKFullIDs = lParameterProfilesOfSameShortDescsCCK.Select(Function(lParamp) lParamp.PP).Distinct()

            'Only one ID should be found. This can always be translated or rather if more than one are found that would mean that we have 2 entries with the same SHORT_DESC but different
            'ids that can most likely not be translated. This case should be as rare as possible however it is possible that this message could appear.
            If lParameterProfilesOfSameShortDescCCKFullIDs.Count() = 1 Then
                aNewParameterProfileDto.ObjectId = lParameterProfilesOfSameShortDescCCKFullIDs.First()
                lNewRndPpForCreation.PP = lParameterProfilesOfSameShortDescCCKFullIDs.First()
            ElseIf lParameterProfilesOfSameShortDescCCKFullIDs.Count() > 1 Then
                Throw New BusinessException("Inconsistent data. The same short description is assigned to multiple Parameter Profiles with different IDs!")
            End If
        End Using

        ' The row is only staged in the current session's context.
        Session.Context.RndvPp.AddFast(Session.Context, lNewRndPpForCreation)
    End Sub

    ''' <summary>
    ''' Clears LastCount, LastScheduled and LastValue on every definition. A Nothing sequence is
    ''' ignored.
    ''' </summary>
    Friend Sub ResetAssignmentFrequencyCounters(aPpPr As IEnumerable(Of ParameterProfileParameterDefinitionFullDTO))
        If aPpPr IsNot Nothing Then
            For Each lPpPr In aPpPr
                ' Update at end of assigment if everything went OK. Reset Last scheduled in case of new parameter definition insert or changed data insert
                lPpPr.LastCount = 0 'Reset
                lPpPr.LastScheduled = Nothing 'Reset
                lPpPr.LastValue = Nothing 'Reset
            Next
        End If
    End Sub

    ''' <summary>
    ''' Inserts a new row when none exists under the new id, version and context keys. Otherwise it
    ''' copies only the compared differences onto the stored row.
    ''' </summary>
    Private Sub UpdateParameterProfileRecord(aParameterProfileDto As ParameterProfileFullDTO, _
                                         aComparisonResult As ComparisonResult, _
                                         aOldParameterProfileDto As ParameterProfileFullDTO)

        Dim lExistingRndPp As RndvPp = Session.Context.RndvPp.FindFast(Session.Context, aParameterProfileDto.ObjectId, aParameterProfileDto.ObjectVersion, aParameterProfileDto.Context, aParameterProfileDto.CONTEXT_KEY1, aParameterProfileDto.CONTEXT_KEY2, aParameterProfileDto.CONTEXT_KEY3, aParameterProfileDto.CONTEXT_KEY4, aParameterProfileDto.CONTEXT_KEY5)
        If lExistingRndPp Is Nothing Then
            ' The old access rights are emptied before the insert, so the AccessRights.Update in
            ' UpdateParameterProfile sees no old rights to compare against.
            aOldParameterProfileDto.AccessRights = New List(Of AccessRightDTO)
            ' With the same id and CompareContextKeys returning True, no old DTO is passed.
            ' InsertParameterProfile then records a standalone insert and sets version 1.
            ' Otherwise the old DTO is passed, which selects the classification-change or
            ' menu-item audit path.
            If aParameterProfileDto.ObjectId.Equals(aOldParameterProfileDto.ObjectId) _
            AndAlso aParameterProfileDto.CompareContextKeys(aOldParameterProfileDto) Then
                InsertParameterProfile(aParameterProfileDto)
            Else
                InsertParameterProfile(aParameterProfileDto, aOldParameterProfileDto:=aOldParameterProfileDto)
            End If
        Else

            ' The stored row is mapped to a DTO, and SetObjectDifferenceOnly applies only the
            ' changed properties to it. This way values that did not differ keep their database
            ' state.
            Dim lSrcPpForUpdate As New ParameterProfileFullDTO

            ' Map current record from DB to DTO
            CustomMapper.Map(lExistingRndPp, lSrcPpForUpdate)

            ' Update only changed object
            aComparisonResult.SetObjectDifferenceOnly(lSrcPpForUpdate)

            ' VERSION validation for LC ID
            Dim lLVersion = VersionValidator.GetActiveVersion(Of RndvLc)(lSrcPpForUpdate.LifeCycle, -1)
            ' The life cycle version is recalculated on every update, whether or not LifeCycle
            ' changed.
            lSrcPpForUpdate.LifeCycleVersion = lLVersion

            ' Update from DTO to DB
            CustomMapper.Map(lSrcPpForUpdate, lExistingRndPp)

            ' The sample life cycle version is recalculated only when the comparison reports a
            ' difference on the property with this name.
            Dim lSampleLifeCycleID = "SampleLifeCycleID"
            If aComparisonResult.Differences.Any(Function(x) x.PropertyName.Equals(lSampleLifeCycleID)) Then
                ' VERSION validation for SC_LC ID
                Dim lScLcVersion = VersionValidator.GetActiveVersion(Of RndvLc)(aParameterProfileDto.SampleLifeCycleID, -1)
                lExistingRndPp.SC_LC_VERSION = lScLcVersion
            End If
            ' Set not nullable properties
            lExistingRndPp.CONFIRM_ASSIGN = If(aParameterProfileDto.ConfirmAssignment = NullableBool.Undefined, NullableBool.False, aParameterProfileDto.ConfirmAssignment)
            ' The same defaults as on insert: Undefined becomes False and NotSet becomes
            ' NotSpecified.
            lExistingRndPp.ALLOW_ANY_PR = If(aParameterProfileDto.AllowAnyParameter = NullableBool.Undefined, NullableBool.False, aParameterProfileDto.AllowAnyParameter)
            lExistingRndPp.INHERIT_AU = If(aParameterProfileDto.InheritAttribute = ThreeState.NotSet, ThreeState.NotSpecified, aParameterProfileDto.InheritAttribute)

            ' Update record only
            lExistingRndPp.WHAT = What.UpdateRecord.GetDescription

            ' Writes the entity's values back through its context entry. The change is staged in
            ' the session's context like the rest of this update.
            Session.Context.Entry(lExistingRndPp).CurrentValues.SetValues(lExistingRndPp)
            Exit Sub

        End If

    End Sub

#End Region

End Class

End Namespace
