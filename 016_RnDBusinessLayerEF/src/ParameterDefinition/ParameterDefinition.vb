' Manages parameter definitions stored as versioned RndvPr rows keyed by PR and VERSION, together
' with their access rights, attributes, method-definition links, chart types and translations.
' Reads go through GetFull, which loads the header row and then asks the lazily created child
' helpers for each collection. Writes go through UpdateParameterDefinition, which compares the
' edited DTO with the old one, inserts a new row or merges differences into the existing entity,
' then hands each child collection to its helper as new and old lists. CreateParameterDefinition
' builds an unsaved default DTO, and CreateNewVersion copies a stored version into the next
' version number. Rows are added to the shared Session context through AddFast and later located
' with FindFast, so the header row must be added before its children are written.
Imports System.Data.Entity
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods

Namespace ParameterDefinition

    Public Class ParameterDefinition
        Inherits BusinessObject
        Implements IParameterDefinition

        ''' <summary>
        ''' Friend constructor: instances are created inside the business layer with the session
        ''' whose context every query and child helper below uses.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Returns Nothing when no row matches the id and version, and only a found header triggers
        ''' the child lookups, so callers must check for Nothing first. Translations and localizable
        ''' properties are read using the DTO itself, so they are set last.
        ''' </summary>
        Friend Function GetFull(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal) As ParameterDefinitionFullDTO Implements IParameterDefinition.GetFull

            Dim lParameterDefinitionFullDto As ParameterDefinitionFullDTO = Session.Context.RndvPr.Where(Function(lUvpr) lUvpr.PR = aParameterDefinitionId AndAlso
                                                                lUvpr.VERSION = aParameterDefinitionVersion).
                                                                Select(CustomMapper.RndvPr_FullDto).
                                                                FirstOrDefault

            If lParameterDefinitionFullDto IsNot Nothing Then
                lParameterDefinitionFullDto.AccessRights = AccessRights.GetHeaders(aParameterDefinitionId, aParameterDefinitionVersion)
                lParameterDefinitionFullDto.Attributes = Attributes.GetHeaders(aParameterDefinitionId, aParameterDefinitionVersion)
                lParameterDefinitionFullDto.ParameterDefinitionMethodDefinitions = MethodDefinitions.GetFullRelations(aParameterDefinitionId, aParameterDefinitionVersion)
                lParameterDefinitionFullDto.ParameterDefinitionChartTypes = ChartTypes.GetHeaderRelations(aParameterDefinitionId, aParameterDefinitionVersion)
                lParameterDefinitionFullDto.Translations = MultiLanguage.GetTranslations(lParameterDefinitionFullDto)
                lParameterDefinitionFullDto.LocalizableProperties = MultiLanguage.GetProperties(lParameterDefinitionFullDto)
            End If

            Return lParameterDefinitionFullDto
        End Function

        ''' <summary>
        ''' Both arguments must have values, since .Value on an empty Nullable throws
        ''' InvalidOperationException. Example: copying version 3 when the validator returns 5
        ''' inserts version 5 with cleared effective dates, records base version 3 in its audit,
        ''' and, because 5 - 3 = 2, also copies the translations of version 3.
        ''' </summary>
        Friend Function CreateNewVersion(aParameterDefinitionId As Decimal?, aParameterDefinitionVersion As Decimal?) As ParameterDefinitionFullDTO Implements IParameterDefinition.CreateNewVersion

            Dim lParameterDefinitionFullDto As ParameterDefinitionFullDTO = GetFull(aParameterDefinitionId.Value, aParameterDefinitionVersion.Value)

            If lParameterDefinitionFullDto Is Nothing Then
                Throw New Exception(
                    String.Format(
                        GetTranslatedException("GetParameterDefinitionFailed"),
                        aParameterDefinitionId.Value,
                        aParameterDefinitionVersion.Value))
            End If

            ' The new version starts without an effective period, so the source's dates are not
            ' inserted with the copy.
            lParameterDefinitionFullDto.EffectiveFrom = Nothing
            lParameterDefinitionFullDto.EffectiveTill = Nothing

            ' The source version is kept so InsertParameterDefinition can record it as the base
            ' version in the audit description.
            Dim lOriginalVersion As Decimal? = lParameterDefinitionFullDto.ObjectVersion
            lParameterDefinitionFullDto.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of RnD.Model.EF.RndvPr)(aParameterDefinitionId.Value)

            ' Any validator result below 2 aborts with the max-version message before anything is
            ' inserted.
            If lParameterDefinitionFullDto.ObjectVersion < 2 Then
                Throw New Exception(String.Format(GetTranslatedException("GetParameterDefMaxVersion"), aParameterDefinitionId.Value))
            End If

            InsertParameterDefinition(lParameterDefinitionFullDto, lOriginalVersion)

            ' Each child helper receives the copied list as new and an empty list as old, so every
            ' entry is created under the new id and version instead of being compared with the
            ' source.
            AccessRights.Update(lParameterDefinitionFullDto.AccessRights, New List(Of AccessRightDTO)(), lParameterDefinitionFullDto.ID, lParameterDefinitionFullDto.ObjectVersion)

            ' FindFast locates the row just added by InsertParameterDefinition; the attributes
            ' helper takes the entity itself rather than id and version.
            Dim lNewPr As RndvPr = Session.Context.RndvPr.FindFast(Session.Context, lParameterDefinitionFullDto.ID, lParameterDefinitionFullDto.ObjectVersion)
            Attributes.Update(lParameterDefinitionFullDto.Attributes.ToList, New List(Of AttributeDTO)(), lNewPr)
            MethodDefinitions.Update(lParameterDefinitionFullDto.ParameterDefinitionMethodDefinitions.ToList, New List(Of ParameterDefinitionMethodDefinitionFullDTO), lParameterDefinitionFullDto.ID, lParameterDefinitionFullDto.ObjectVersion)
            ChartTypes.Update(lParameterDefinitionFullDto.ParameterDefinitionChartTypes.ToList, New List(Of ParameterDefinitionChartTypeDTO)(), lParameterDefinitionFullDto.ID, lParameterDefinitionFullDto.ObjectVersion)

            ' Translations are copied only when the new version is more than one above the source;
            ' for source 4 and new 5 the difference is 1 and nothing is copied here.
            If (lParameterDefinitionFullDto.ObjectVersion - aParameterDefinitionVersion) > 1 Then
                AddTranslationsToStandardProperties(aParameterDefinitionId, aParameterDefinitionVersion, lParameterDefinitionFullDto.ObjectVersion)
            End If

            Return lParameterDefinitionFullDto
        End Function

        ''' <summary>
        ''' Looks for the one version of the definition that is modifiable and not active.
        ''' SingleOrDefault throws if more than one such version exists and gives Nothing when none
        ''' does; the result is a mapped header without child collections.
        ''' </summary>
        Friend Function GetEditableVersion(aId As Decimal?) As ParameterDefinitionFullDTO Implements IParameterDefinition.GetEditableVersion
            Dim lEditable As [RnD].[Model].EF.RndvPr = Session.Context.RndvPr.SingleOrDefault(Function(x) x.PR = aId.Value AndAlso x.ALLOW_MODIFY = AllowModify.Yes AndAlso x.ACTIVE = NullableBool.False)

            If lEditable IsNot Nothing Then
                Dim lNewParameterDefinition As New ParameterDefinitionFullDTO()

                CustomMapper.Map(lEditable, lNewParameterDefinition)

                Return lNewParameterDefinition
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns an empty list, not Nothing, when the given version cannot be resolved or is not
        ''' active.
        ''' </summary>
        Friend Function GetAssignedMethodDefinitions(aId As Decimal?, aVersion As Decimal?) As List(Of MethodDefinitionHeaderDTO) Implements IParameterDefinition.GetAssignedMethodDefinitions
            Dim lResult As New List(Of MethodDefinitionHeaderDTO)()

            Dim lActiveVersion As ObjectVersion = VersionValidator.TryGetActiveVersion(Of Rndvpr)(aId.Value, aVersion.Value)

            If lActiveVersion Is Nothing OrElse lActiveVersion.IsActive = False Then
                Return lResult
            End If

            ' Links are read for the version returned by the validator rather than for aVersion
            ' directly.
            Dim lAssignedMtList As List(Of RndvPrMt) = Session.Context.RndvPrMt.Where(Function(lRndvMt) lRndvMt.PR = aId AndAlso lRndvMt.VERSION = lActiveVersion.Version).ToList()

            For Each lAssignedMt As RndvPrMt In lAssignedMtList

                '1.Get all methods which are active now
                Dim lActualRndvMt As RndvMt = Nothing

                ' An MT_VERSION of -1 selects whichever version of the method is currently active;
                ' any other value must match a version that is itself active. In both cases links
                ' to methods without an active matching version are left out of the result.
                If lAssignedMt.MT_VERSION = Decimal.MinusOne Then
                    lActualRndvMt = Session.Context.RndvMt.FirstOrDefault(Function(x) x.MT = lAssignedMt.MT AndAlso x.ACTIVE = NullableBool.True)

                Else
                    lActualRndvMt = Session.Context.RndvMt.FirstOrDefault(Function(x) x.MT = lAssignedMt.MT AndAlso x.VERSION = lAssignedMt.MT_VERSION.Value AndAlso x.ACTIVE = NullableBool.True)
                End If

                If lActualRndvMt IsNot Nothing Then
                    Dim lMethodDefinitionForParameterDefinitionDTO As New MethodDefinitionHeaderDTO() With {
                        .ObjectId = lActualRndvMt.MT, .ObjectVersion = lActualRndvMt.VERSION, .Description = lActualRndvMt.DESCRIPTION,
                        .ShortDescription = lActualRndvMt.SHORT_DESC
                    }

                    lResult.Add(lMethodDefinitionForParameterDefinitionDTO)
                End If
            Next

            Return lResult
        End Function

        ''' <summary>
        ''' A DTO with version 1 and id 0 is handled as a copy: it gets a fresh sequence id, its
        ''' method links lose their counters, and the flag makes every child helper receive an empty
        ''' old list so all children are inserted. Otherwise a stored row that is not modifiable
        ''' accepts only translation changes, and only with write access.
        ''' </summary>
        Friend Sub UpdateParameterDefinition(aNewParameterDefinition As ParameterDefinitionFullDTO, aOldParameterDefinition As ParameterDefinitionFullDTO) Implements IParameterDefinition.UpdateParameterDefinition

            Dim lSampleLifeCycleIdChanged As Boolean = False
            Dim lLookinglike As CompareLogic = Utilities.CompareObjectsUtils.GetObjectComparer(GetType(ParameterDefinitionFullDTO))

            If aNewParameterDefinition.ObjectVersion.Value = 1 AndAlso aNewParameterDefinition.ID.Value = 0 Then
                ' The old DTO keeps its own id, so the ids now differ and
                ' UpdateParameterDefinitionRecord inserts the row as a copy of
                ' aOldParameterDefinition.
                aNewParameterDefinition.ID = SequenceGenerator.GetSequence(Of Rndvpr)()
                ResetAFCounters(aNewParameterDefinition.ParameterDefinitionMethodDefinitions)
                lSampleLifeCycleIdChanged = True
            Else
                ' Only ALLOW_MODIFY and AR are loaded. When no row exists yet, as for a DTO from
                ' CreateParameterDefinition, the status is Nothing and the full save below runs.
                Dim lCurrentObjectStatus As HasComputedAllowModify = Session.Context.RndvPr.Where(Function(lPr) lPr.PR = aOldParameterDefinition.ID AndAlso lPr.VERSION = aOldParameterDefinition.ObjectVersion).Select(
                    Function(lPr) New HasComputedAllowModify() With {
                        .StatusAllowModify = lPr.ALLOW_MODIFY,
                        .AccessRight = lPr.AR}).SingleOrDefault()

                '3. Update translations which can be changed and are defined on existing translations
                If lCurrentObjectStatus IsNot Nothing AndAlso lCurrentObjectStatus.AllowModify <> AllowModify.Yes Then
                    ' With write access on a locked item, a translation difference is saved on its
                    ' own and the method returns before any header or child update; with no
                    ' translation difference, or without write access, ReadOnlyItem is thrown.
                    If lCurrentObjectStatus.AccessRight = RnD.Common.Enums.AccessRight.Write Then
                        If lLookinglike.Compare(aNewParameterDefinition.Translations, aOldParameterDefinition.Translations).Differences.Any() Then
                            MultiLanguage.UpdateTranslations(aNewParameterDefinition)
                            Return
                        End If

                        Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                    End If

                    Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                End If
            End If

            ' Only when the comparer finds a difference is the header row inserted or merged.
            Dim lComparisonResult As ComparisonResult = lLookinglike.Compare(aNewParameterDefinition, aOldParameterDefinition)

            If lComparisonResult.Differences.Any() Then
                UpdateParameterDefinitionRecord(aNewParameterDefinition, lComparisonResult, aOldParameterDefinition)
            End If

            ' Children are written even when the header had no differences. Null lists become
            ' empty ones, and with the flag set the old list is emptied so each entry counts as
            ' new. UpdateParameterDefinitionRecord must run first, because it may clear the old
            ' access rights and add the row that FindFast returns.
            AccessRights.Update(If(aNewParameterDefinition.AccessRights IsNot Nothing, aNewParameterDefinition.AccessRights, New List(Of AccessRightDTO)()), If(aOldParameterDefinition.AccessRights IsNot Nothing AndAlso Not lSampleLifeCycleIdChanged, aOldParameterDefinition.AccessRights, New List(Of AccessRightDTO)()), aNewParameterDefinition.ID, aNewParameterDefinition.ObjectVersion)

            Dim lNewPr As RndvPr = Session.Context.RndvPr.FindFast(Session.Context, aNewParameterDefinition.ID, aNewParameterDefinition.ObjectVersion)
            Attributes.Update(If(aNewParameterDefinition.Attributes IsNot Nothing, aNewParameterDefinition.Attributes.ToList, New List(Of AttributeDTO)()), If(aOldParameterDefinition.Attributes IsNot Nothing AndAlso Not lSampleLifeCycleIdChanged, aOldParameterDefinition.Attributes.ToList, New List(Of AttributeDTO)()), lNewPr)
            MethodDefinitions.Update(If(aNewParameterDefinition.ParameterDefinitionMethodDefinitions IsNot Nothing, aNewParameterDefinition.ParameterDefinitionMethodDefinitions.ToList, New List(Of ParameterDefinitionMethodDefinitionFullDTO)()), If(aOldParameterDefinition.ParameterDefinitionMethodDefinitions IsNot Nothing AndAlso Not lSampleLifeCycleIdChanged, aOldParameterDefinition.ParameterDefinitionMethodDefinitions.ToList, New List(Of ParameterDefinitionMethodDefinitionFullDTO)()), aNewParameterDefinition.ID, aNewParameterDefinition.ObjectVersion)
            ChartTypes.Update(If(aNewParameterDefinition.ParameterDefinitionChartTypes IsNot Nothing, aNewParameterDefinition.ParameterDefinitionChartTypes.ToList, New List(Of ParameterDefinitionChartTypeDTO)()), If(aOldParameterDefinition.ParameterDefinitionChartTypes IsNot Nothing AndAlso Not lSampleLifeCycleIdChanged, aOldParameterDefinition.ParameterDefinitionChartTypes.ToList, New List(Of ParameterDefinitionChartTypeDTO)()), aNewParameterDefinition.ID, aNewParameterDefinition.ObjectVersion)

            ' Translations are saved last, after the header row exists in the context.
            MultiLanguage.UpdateTranslations(aNewParameterDefinition)
        End Sub

        ''' <summary>
        ''' Builds an unsaved DTO with defaults for a new definition; nothing is added to the
        ''' context, although the id is already drawn from the sequence. Lifecycle, first transition
        ''' and state flags come from the object defaults for parameter definitions.
        ''' </summary>
        Friend Function CreateParameterDefinition() As ParameterDefinitionFullDTO Implements IParameterDefinition.CreateParameterDefinition
            Dim lNewDefinition As New ParameterDefinitionFullDTO()
            Dim lNewRndvPr As New RndvPr()

            Dim lDefault As RndvObjects = (From lDef In Session.Context.RndvObjects Where lDef.OBJECT = ObjectType.ParameterDefinition Select lDef).FirstOrDefault()
            Dim lDefaultLifeCycleObject As RndvObjects = Session.Context.RndvObjects.Where(Function(lDefaultLifeCycle) lDefaultLifeCycle.OBJECT = ObjectType.LifeCycle).FirstOrDefault()
            ' The first transition is the one leaving the fixed state id used here within the
            ' default lifecycle; its target state supplies the initial SS and the ACTIVE and
            ' ALLOW_MODIFY flags.
            Dim lFirstLifeCycleStateTransition As RndvLcTr = (From lSs In Session.Context.RndvLcTr Where lSs.LC = lDefault.DEF_LC AndAlso lSs.SS_FROM = 1000002 Select lSs).FirstOrDefault()
            Dim lFirstFlag As RndvSs = (From lFlags In Session.Context.RndvSs Where lFlags.SS = lFirstLifeCycleStateTransition.SS_TO Select lFlags).FirstOrDefault()
            Dim lDefaultLifeCycleData As RndvLc = (From lLifeCycle In Session.Context.RndvLc Where lLifeCycle.LC = lDefault.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True Select lLifeCycle).FirstOrDefault()

            lNewRndvPr.PR = SequenceGenerator.GetSequence(Of RndvPr)()

            lNewRndvPr.ACTIVE = lFirstFlag.ACTIVE
            lNewRndvPr.AR = RnD.Common.Enums.AccessRight.Write
            lNewRndvPr.ALLOW_MODIFY = lFirstFlag.ALLOW_MODIFY

            lNewRndvPr.LC = lDefault.DEF_LC
            lNewRndvPr.LC_VERSION = lDefaultLifeCycleData.VERSION
            lNewRndvPr.LOG_HS = lDefault.LOG_HS
            lNewRndvPr.SS = lFirstLifeCycleStateTransition.SS_TO
            ' The null-conditional leaves SC_LC as Nothing when no lifecycle object row exists;
            ' InsertParameterDefinition later fills a missing SC_LC with its own fallback.
            lNewRndvPr.SC_LC = lDefaultLifeCycleObject?.DEF_LC
            lNewRndvPr.VERSION = 1
            lNewRndvPr.INHERIT_AU = ThreeState.Yes

            CustomMapper.Map(lNewRndvPr, lNewDefinition)

            lNewDefinition.LifeCycleDescription = lDefaultLifeCycleData.NAME

            Dim lAccessRightsManager As New AccessRight.AccessRightsManager(Session)

            ' Only access rights, attributes and chart types get collections here;
            ' UpdateParameterDefinition substitutes empty lists for any child collection that is
            ' null.
            lNewDefinition.AccessRights = lAccessRightsManager.GetInitialAccessRights(ObjectType.ParameterDefinition)
            lNewDefinition.Attributes = New List(Of AttributeDTO)()
            lNewDefinition.ParameterDefinitionChartTypes = New List(Of ParameterDefinitionChartTypeDTO)()

            Return lNewDefinition
        End Function

        ''' <summary>
        ''' Delegates straight to the attributes helper; unlike the other interface members it is
        ''' Public.
        ''' </summary>
        Public Function GetParameterDefinitionAttributes(id As Decimal, version As Decimal) As IEnumerable(Of AttributeValueListDTO) Implements IParameterDefinition.GetParameterDefinitionAttributes
            Return Me.Attributes.GetParameterAttributesValueList(id, version)
        End Function

        ''' <summary>
        ''' If no row exists for the edited id and version, the DTO is inserted, as new when its id
        ''' equals the old one and as a copy of the old DTO otherwise; clearing the old access
        ''' rights first makes the caller's access-right update treat every entry as new. If the row
        ''' exists, it is mapped to a DTO, adjusted with the comparison result and mapped back onto
        ''' the tracked entity.
        ''' </summary>
        Private Sub UpdateParameterDefinitionRecord(aNewParameterDefinition As ParameterDefinitionFullDTO, aComparisonResult As ComparisonResult, aOldParameterDefinition As ParameterDefinitionFullDTO)
            Dim lOriginalParameterDefinition As ParameterDefinitionFullDTO
            Dim lNewPr As RndvPr = Session.Context.RndvPr.FindFast(Session.Context, aNewParameterDefinition.ID, aNewParameterDefinition.ObjectVersion)

            If lNewPr Is Nothing Then
                aOldParameterDefinition.AccessRights = New List(Of AccessRightDTO)()

                '5.b If item is not found in the db the it has to be inserted
                If aNewParameterDefinition.ID = aOldParameterDefinition.ID Then
                    InsertParameterDefinition(aNewParameterDefinition)
                Else
                    InsertParameterDefinition(aNewParameterDefinition, aOldParameterDefinitionDto:=aOldParameterDefinition)
                End If
            Else
                lOriginalParameterDefinition = New ParameterDefinitionFullDTO
                ' The database row, not the caller's DTO, is the base of the merge;
                ' SetObjectDifferenceOnly receives the comparison result together with that
                ' snapshot.
                CustomMapper.Map(lNewPr, lOriginalParameterDefinition)
                'Get source database object and map it so it could be merged into database

                ExtensionMethods.SetObjectDifferenceOnly(aComparisonResult, lOriginalParameterDefinition)

                ' SampleLifeCycleID is matched by property name in the comparison result; when it
                ' changed, SC_LC_VERSION is set to the active version of the new lifecycle, with
                ' -1 passed as the version argument.
                Dim lNewSampleLifeCycleId As String = "SampleLifeCycleID"
                '2. If there are LC differences which need to be updated
                If aComparisonResult.Differences.Any(Function(x) x.PropertyName.Equals(lNewSampleLifeCycleId)) Then
                    'Get version of LifeCycle
                    Dim lSampleLifeCycleVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(aNewParameterDefinition.SampleLifeCycleID, Decimal.MinusOne)
                    lNewPr.SC_LC_VERSION = lSampleLifeCycleVersion
                End If

                CustomMapper.Map(lOriginalParameterDefinition, lNewPr)

                'Map every property which is not read only
                lNewPr.ALLOW_ANY_MT = If(aNewParameterDefinition.AllowAnyMethod = 0, NullableBool.Undefined, aNewParameterDefinition.AllowAnyMethod)
                ' INHERIT_AU, like ALLOW_ANY_MT above, replaces a zero DTO value with the same
                ' default InsertParameterDefinition uses.
                lNewPr.INHERIT_AU = If(aNewParameterDefinition.InheritAttribute = 0, ThreeState.Yes, aNewParameterDefinition.InheritAttribute)
                ' WHAT records the kind of change; the insert path sets CREATION or COPY instead.
                lNewPr.WHAT = What.MODIFICATION.ToString

                Session.Context.Entry(lNewPr).CurrentValues.SetValues(lNewPr)
            End If
        End Sub


        ''' <summary>
        ''' Inserts parameter definition DTO object into session context
        ''' </summary>
        ''' <param name="aOldParameterDefinitionDto">If parameter is set, the definition is created from this original object, if not set, new definition is created</param>
        ''' <param name="aNewParameterDefinitionDto">Object which is updated or inserted</param>
        ''' <param name="aBaseEntityVersion">Base entity version if objet was created due to version change</param>
        Private Sub InsertParameterDefinition(aNewParameterDefinitionDto As ParameterDefinitionFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldParameterDefinitionDto As ParameterDefinitionFullDTO = Nothing)

            Dim lNewRndvPr As New RndvPr

            Dim lOriginalRndvPr = New RndvPr

            ' Mapping happens before the duplicate check so it uses the short description and id
            ' the new row will have.
            CustomMapper.Map(aNewParameterDefinitionDto, lNewRndvPr)

            Using lNewSession = RnD.BusinessLayer.EF.Factory.SessionFactoryLocator.Factory.Create(Session)
                ' Short descriptions are compared case-insensitively and rows with the same PR are
                ' excluded, so other versions of this definition may share the text while any
                ' other definition may not.
                If (From lPr In lNewSession.Context.RndvPr Where lPr.SHORT_DESC.ToLower = lNewRndvPr.SHORT_DESC.ToLower AndAlso lPr.PR <> lNewRndvPr.PR Select lPr).Any() Then
                    Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
                End If
            End Using

            ' Every insert starts in the fixed state id used here, overriding any SS and flags the
            ' DTO carried; Single throws unless exactly one state row has that id.
            Dim lFirstFlag As RndvSs = (From lSs In Session.Context.RndvSs Where lSs.SS = 1000003 Select lSs).Single()


            lNewRndvPr.ALLOW_MODIFY = lFirstFlag.ALLOW_MODIFY
            lNewRndvPr.ACTIVE = lFirstFlag.ACTIVE
            lNewRndvPr.SS = 1000003
            ' The following lines replace missing or zero values with fixed defaults and keep
            ' values the DTO already set.
            lNewRndvPr.ALARM_ORDER = If(lNewRndvPr.ALARM_ORDER, "abc")
            lNewRndvPr.ALLOW_ANY_MT = If(aNewParameterDefinitionDto.AllowAnyMethod = 0, NullableBool.Undefined, aNewParameterDefinitionDto.AllowAnyMethod)
            lNewRndvPr.CALC_METHOD = If(lNewRndvPr.CALC_METHOD = CalculationMethod.Undefined, CalculationMethod.Evaluate, lNewRndvPr.CALC_METHOD)
            lNewRndvPr.CONFIRM_UID = If(lNewRndvPr.CONFIRM_UID = 0, NullableBool.Undefined, lNewRndvPr.CONFIRM_UID)
            lNewRndvPr.SC_LC = If(lNewRndvPr.SC_LC.HasValue, lNewRndvPr.SC_LC, 1000006)

            ' Both lifecycle versions are resolved to the currently active versions, with -1
            ' passed as the version, replacing whatever versions the DTO held.
            Dim lActiveLifeCycleVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lNewRndvPr.LC, Decimal.MinusOne)
            Dim lSampleLifeCycleVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lNewRndvPr.SC_LC, Decimal.MinusOne)

            lNewRndvPr.LC_VERSION = lActiveLifeCycleVersion
            lNewRndvPr.SC_LC_VERSION = lSampleLifeCycleVersion

            lNewRndvPr.INHERIT_AU = If(aNewParameterDefinitionDto.InheritAttribute = 0, ThreeState.Yes, aNewParameterDefinitionDto.InheritAttribute)
            lNewRndvPr.WHAT = What.CREATION.ToString

            ' Only CreateNewVersion passes a base version; the audit description stores it under
            ' the BaseEntityVersion key.
            If aBaseEntityVersion.HasValue Then
                Dim lWhatDescription As New Dictionary(Of String, Object)
                lWhatDescription.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription(), aBaseEntityVersion)
                lNewRndvPr.SetAuditWhatDescription(What.CreateNewVersion.GetDescription(), Session, Nothing, lWhatDescription)
            End If

            ' With an old DTO the row is audited as a copy, the old DTO being mapped into a
            ' separate entity that serves as the audit's original; this runs after the
            ' base-version branch, so its audit call comes last.
            If aOldParameterDefinitionDto Is Nothing Then
                lNewRndvPr.WHAT = What.CREATION.ToString
            Else
                lNewRndvPr.WHAT = What.COPY.ToString
                CustomMapper.Map(aOldParameterDefinitionDto, lOriginalRndvPr)
                lNewRndvPr.SetAuditWhatDescription(lNewRndvPr.WHAT, Session, lOriginalRndvPr, Nothing)
            End If

            ' Callers reach the added row afterwards through FindFast with the same id and
            ' version.
            Session.Context.RndvPr.AddFast(Session.Context, lNewRndvPr)
        End Sub

        ''' <summary>
        ''' Clears LastCount, LastScheduled and LastValue on each method link so a copied definition
        ''' does not start with the source's values; a null collection is ignored.
        ''' </summary>
        Private Sub ResetAFCounters(aPrMt As IEnumerable(Of ParameterDefinitionMethodDefinitionFullDTO))

            If aPrMt IsNot Nothing Then
                For Each lMExecution In aPrMt
                    lMExecution.LastCount = 0
                    lMExecution.LastScheduled = Nothing
                    lMExecution.LastValue = Nothing
                Next
            End If

        End Sub

        ''' <summary>
        ''' Copies every RndvPrLang row of the parent version to aCurrentVersion, keeping PR and
        ''' language and duplicating short description, description and DEF_VAL; all three arguments
        ''' must have values.
        ''' </summary>
        Private Sub AddTranslationsToStandardProperties(aParentId As Decimal?, aParentVersion As Decimal?, aCurrentVersion As Decimal?)
            'Translations for standard attributes
            Dim lTranslations As IQueryable(Of RndvPrLang) = Session.Context.RndvPrLang.Where(Function(x) x.PR = aParentId.Value AndAlso x.VERSION = aParentVersion.Value)

            For Each lTranslation As RndvPrLang In lTranslations
                Dim lNewText As New RndvPrLang() With {.PR = lTranslation.PR, .VERSION = aCurrentVersion.Value, .LANG_ID = lTranslation.LANG_ID, .SHORT_DESC = lTranslation.SHORT_DESC, .DESCRIPTION = lTranslation.DESCRIPTION, .DEF_VAL = lTranslation.DEF_VAL}

                Session.Context.RndvPrLang.Add(lNewText)
            Next
        End Sub

#Region "ACCESSORS"
        ''' <summary>
        ''' Each of the four helpers is created on first access and then reused for the life of this
        ''' instance, bound to the same Session, so child writes land in the same context as the
        ''' header row.
        ''' </summary>
        Private mParameterDefinitionAccessRights As ParameterDefinitionAccessRights

        Private ReadOnly Property AccessRights As ParameterDefinitionAccessRights
            Get
                If mParameterDefinitionAccessRights Is Nothing Then
                    mParameterDefinitionAccessRights = New ParameterDefinitionAccessRights(Session)
                End If

                Return mParameterDefinitionAccessRights
            End Get
        End Property

        Private mMethodDefinitions As ParameterDefinitionMethodDefinitions

        Private ReadOnly Property MethodDefinitions As ParameterDefinitionMethodDefinitions
            Get
                If mMethodDefinitions Is Nothing Then
                    mMethodDefinitions = New ParameterDefinitionMethodDefinitions(Session)
                End If

                Return mMethodDefinitions
            End Get
        End Property

        Private mParameterDefinitionAttributes As ParameterDefinitionAttributes

        Private ReadOnly Property Attributes As ParameterDefinitionAttributes
            Get
                If mParameterDefinitionAttributes Is Nothing Then
                    mParameterDefinitionAttributes = New ParameterDefinitionAttributes(Session)
                End If

                Return mParameterDefinitionAttributes
            End Get
        End Property

        ''' <summary>
        ''' GetFull reads header relations from this helper, and both CreateNewVersion and
        ''' UpdateParameterDefinition call its Update with new and old lists.
        ''' </summary>
        Private mParameterDefinitionChartTypes As ParameterDefinitionChartTypes

        Private ReadOnly Property ChartTypes As ParameterDefinitionChartTypes
            Get
                If mParameterDefinitionChartTypes Is Nothing Then
                    mParameterDefinitionChartTypes = New ParameterDefinitionChartTypes(Session)
                End If

                Return mParameterDefinitionChartTypes
            End Get
        End Property
#End Region
    End Class

End Namespace
