' Manages request templates and request classes: it reads templates as header or full DTOs,
' prepares defaults for a new template, saves edits and new versions, and keeps the request-class
' list in step with an edited copy. Reads query Session.Context views and project them through
' CustomMapper, and a version of -1 is resolved to the active version first. Writes compare a new
' DTO with an old one using CompareNetObjects, write the template row and then pass each related
' collection to a helper as new and old lists. The helpers are created lazily and share this
' object's session, and no save call appears here, so changes stay staged in the context.
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.FormulationType
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.RequestTemplate
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace RequestTemplate
    Partial Public Class RequestTemplate
        Inherits Base.BusinessObject
        Implements IRequestTemplate

        ''' <summary>
        ''' Friend, so only code in this assembly builds the object; the session given here is the
        ''' one every lazily created helper below is handed as well.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "GetHeader/FullDTO By ID And Version No"

        ''' <summary>
        ''' Builds the full DTO by mapping the header from GetHeader and then filling each related
        ''' list from its helper, using the header's own ID and ObjectVersion. A version of -1 is
        ''' therefore resolved once in GetHeader, and the helpers see the concrete number.
        ''' Attributes and AccessRights are left as empty lists here; CreateNewVersion fills them
        ''' itself. When the header lookup yields Nothing, the null check skips the enrichment and
        ''' Nothing is returned.
        ''' </summary>
        <Title>
        Public Function GetFull(ByVal aRequestTemplate As Decimal?, ByVal aRequestTemplateVersion As Decimal?) As RequestTemplateFullDTO Implements IRequestTemplate.GetFull
            Dim lLastObjectDTO As RequestTemplateFullDTO = AutoMapper.Mapper.Map(Of RequestTemplateHeaderDTO, RequestTemplateFullDTO)(GetHeader(aRequestTemplate, aRequestTemplateVersion))

            If lLastObjectDTO IsNot Nothing Then
                lLastObjectDTO.Attributes = New List(Of AttributeDTO)
                lLastObjectDTO.AccessRights = New List(Of AccessRightDTO)

                lLastObjectDTO.LocationTypes = Locations.GetRequestTemplateLocations(lLastObjectDTO.ID, lLastObjectDTO.ObjectVersion)

                lLastObjectDTO.SampleTypes = SampleTypes.GetFullRelations(lLastObjectDTO.ID, lLastObjectDTO.ObjectVersion)

                lLastObjectDTO.InfoProfiles = InfoProfiles.GetFullRelations(lLastObjectDTO.ID, lLastObjectDTO.ObjectVersion)

                lLastObjectDTO.ChildRequests = ChildRequests.GetFullRelations(lLastObjectDTO.ID, lLastObjectDTO.ObjectVersion)
                ' Translations and localizable properties are read after the ID and version are on
                ' the DTO, because MultiLanguage works from the DTO itself.
                lLastObjectDTO.Translations = MultiLanguage.GetTranslations(lLastObjectDTO)
                lLastObjectDTO.LocalizableProperties = MultiLanguage.GetProperties(lLastObjectDTO)

                lLastObjectDTO.AssignedFormulationLayout = AssignedLayouts.GetAssignedLayouts(lLastObjectDTO.ID, lLastObjectDTO.ObjectVersion)
                ' Both code masks are passed through the custom function resolver, so the DTO
                ' carries the form the resolver returns for BaseCustomCodeMask.
                lLastObjectDTO.SampleCodeMask = Session.CustomFunctionResolver.NormalizeCustomFunctionShortDescription(Of RnD.Model.BaseCustomCodeMask)(lLastObjectDTO.SampleCodeMask)
                lLastObjectDTO.RequestCodeMask = Session.CustomFunctionResolver.NormalizeCustomFunctionShortDescription(Of RnD.Model.BaseCustomCodeMask)(lLastObjectDTO.RequestCodeMask)
            End If
            Return lLastObjectDTO
        End Function

        ''' <summary>
        ''' Looks up one header by template ID and version. A version of -1 asks VersionValidator
        ''' for the active version and substitutes it when one is returned; otherwise -1 stays in
        ''' the query. A null version makes the comparison with -1 Nothing, so the active-version
        ''' lookup is skipped. SingleOrDefault yields Nothing for no match and throws if more than
        ''' one row shares the ID and version.
        ''' </summary>
        <Title>
        Public Function GetHeader(ByVal aRequestTemplate As Decimal?, ByVal aRequestTemplateVersion As Decimal?) As RequestTemplateHeaderDTO Implements IRequestTemplate.GetHeader
            If aRequestTemplateVersion = -1 Then
                ' aRequestTemplate.Value is read here, so a -1 version with a null ID throws
                ' before any query runs.
                Dim lVersion = VersionValidator.TryGetActiveVersion(Of RequestTemplateRecord)(aRequestTemplate.Value, aRequestTemplateVersion.Value)
                If lVersion IsNot Nothing Then
                    aRequestTemplateVersion = lVersion.Version
                End If
            End If

            Return Session.Context.RndvRt.Where(Function(lRt) lRt.RT = aRequestTemplate AndAlso lRt.VERSION = aRequestTemplateVersion).Select(CustomMapper.RndvRt_Dto).SingleOrDefault()
        End Function

#End Region

        ''' <summary>
        ''' Returns a deferred query over active templates sorted by short description; nothing is
        ''' read until the caller enumerates it.
        ''' </summary>
        <Title>
        Friend Function GetActiveRequestTypes() As IQueryable(Of RequestTemplateFullDTO) Implements IRequestTemplate.GetActiveRequestTypes
            Return Session.Context.RndvRt.
                Where(Function(x) x.ACTIVE = ThreeState.Yes).
                OrderBy(Function(x) x.SHORT_DESC).
                Select(CustomMapper.RndvRt_FullDto)
        End Function

        ''' <summary>
        ''' Finds the ID of an active template whose short description matches exactly. If several
        ''' active rows match, FirstOrDefault takes whichever the query returns first. No match
        ''' raises a BusinessException, with the short description formatted into the translated
        ''' message.
        ''' </summary>
        <Title>
        Public Function GetActiveRequestIdByItsShortDescription(aShortDesc As String) As Decimal? Implements IRequestTemplate.GetActiveRequestIdByItsShortDescription
            Dim lActiveObject = Session.Context.RndvRt.FirstOrDefault(Function(x) x.ACTIVE = ThreeState.Yes AndAlso
                                                                        x.SHORT_DESC.Equals(aShortDesc))
            If lActiveObject Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("RequestTemplateNotFoundOrHasNoActiveVersion"), aShortDesc))
            End If

            Return lActiveObject.RT
        End Function

        ''' <summary>
        ''' Works like the ID-based GetHeader but is keyed by short description. For -1 it first
        ''' takes any row with that short description to learn its ID, then asks for that ID's
        ''' active version. If either step finds nothing, -1 remains and the final query runs with
        ''' it.
        ''' </summary>
        <Title>
        Public Function GetHeader(aRequestTemplateShortDescription As String, aRequestTemplateVersion As Decimal) As RequestTemplateHeaderDTO Implements IRequestTemplate.GetHeader
            If aRequestTemplateVersion = -1 Then
                Dim lDef As RequestTemplateRecord = Session.Context.RndvRt.
                    FirstOrDefault(Function(x) x.SHORT_DESC = aRequestTemplateShortDescription)
                If lDef IsNot Nothing Then
                    Dim lRt As Decimal = lDef.RT
                    Dim lActiveVersion = VersionValidator.TryGetActiveVersion(Of RequestTemplateRecord)(lRt, aRequestTemplateVersion)
                    If lActiveVersion IsNot Nothing Then
                        aRequestTemplateVersion = lActiveVersion.Version
                    End If
                End If
            End If

            Return Session.Context.RndvRt.Where(Function(lRt) lRt.SHORT_DESC = aRequestTemplateShortDescription AndAlso lRt.VERSION = aRequestTemplateVersion).Select(CustomMapper.RndvRt_Dto).SingleOrDefault()
        End Function

        ''' <summary>
        ''' Copies an existing template version into a new version number. It loads the full DTO,
        ''' adds its access rights and attributes, clears the effective dates and inserts the header
        ''' under the next version. Each related collection is then written against an empty old
        ''' list, so every item is recreated for the new version. Favorites follow, and
        ''' standard-property translations are copied only when the new number is more than one
        ''' above aVersion.
        ''' </summary>
        <Title>
        Friend Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As RequestTemplateFullDTO Implements IRequestTemplate.CreateNewVersion
            Dim lLastRequestTemplate As RequestTemplateFullDTO = GetFull(aId, aVersion)
            If lLastRequestTemplate Is Nothing Then
                Throw New Exception(GetTranslatedException("GetRequestTemplate"))
            End If

            ' GetFull leaves these two lists empty, so they are fetched here with aId and aVersion
            ' as passed, not with the resolved ObjectVersion.
            lLastRequestTemplate.AccessRights = AccessRights.GetHeaders(aId.Value, aVersion.Value)
            lLastRequestTemplate.Attributes = Attributes.GetHeaders(aId.Value, aVersion.Value)

            lLastRequestTemplate.EffectiveFrom = Nothing
            lLastRequestTemplate.EffectiveTill = Nothing

            ' The source version is kept before ObjectVersion is overwritten. It becomes the base
            ' version that InsertRequestTemplate records and the source version for Favorites.
            Dim lOldVersion As Decimal? = lLastRequestTemplate.ObjectVersion

            lLastRequestTemplate.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of RequestTemplateRecord)(aId)

            ' A new version of an existing template must be at least 2. For example, if
            ' GetNextPossibleVersion returned 1, the call stops here with the translated
            ' GetMaxVersionRequestTemplate message.
            If lLastRequestTemplate.ObjectVersion < 2 Then
                Throw New Exception(GetTranslatedException("GetMaxVersionRequestTemplate"))
            End If

            InsertRequestTemplate(lLastRequestTemplate, lOldVersion)
            ' The header record just added is fetched so Attributes.Update can attach rows to it;
            ' passing an empty old list makes every copied attribute count as new.
            Dim lRndvRt As RequestTemplateRecord = Session.Context.RndvRt.FindFast(Session.Context, lLastRequestTemplate.ID, lLastRequestTemplate.ObjectVersion)
            Attributes.Update(lLastRequestTemplate.Attributes.ToList(), New List(Of AttributeDTO), lRndvRt)

            ' Info profiles whose attribute list is present but empty get their attributes loaded
            ' using the profile's own RT, Version, IP, IP_Version and Sequence, which were read
            ' for the source version. A Nothing list is left untouched.
            For Each lInfoProfile In lLastRequestTemplate.InfoProfiles
                If lInfoProfile.Attributes IsNot Nothing AndAlso Not lInfoProfile.Attributes.Any Then
                    lInfoProfile.Attributes = RequestTemplateInfoProfileAttributes.GetHeaders(lInfoProfile.RT, lInfoProfile.Version, lInfoProfile.IP, lInfoProfile.IP_Version, lInfoProfile.Sequence)
                End If
            Next

            ' Each collection update below compares the copied items with an empty list, so all of
            ' them are written under the template's ID and new ObjectVersion.
            Locations.Update(lLastRequestTemplate.LocationTypes.ToList(), New List(Of LocationTypeDTO), lLastRequestTemplate.ObjectType, lLastRequestTemplate.ID, lLastRequestTemplate.ObjectVersion)

            SampleTypes.Update(lLastRequestTemplate.SampleTypes.ToList(), New List(Of RequestTemplateSampleTypeFullDTO), lLastRequestTemplate.ID, lLastRequestTemplate.ObjectVersion)

            InfoProfiles.Update(lLastRequestTemplate.InfoProfiles.ToList(), New List(Of RequestTemplateInfoProfileFullDTO), lLastRequestTemplate.ID, lLastRequestTemplate.ObjectVersion)

            ChildRequests.Update(lLastRequestTemplate.ChildRequests.ToList(), New List(Of RequestTemplateRequestTemplateFullDTO), lLastRequestTemplate.ID, lLastRequestTemplate.ObjectVersion)

            AccessRights.Update(lLastRequestTemplate.AccessRights, New List(Of AccessRightDTO), lLastRequestTemplate.ID, lLastRequestTemplate.ObjectVersion)

            'adding empty layouts so database records for this layout are not created
            Dim lEmptyLayouts As New AssignedFormulationTypeLayouts With {.NodeFormulationLayout = New AssignedFormulationTypeLayoutDTO With {.LayoutType = RnD.Common.Enums.LayoutType.FormulationNode},
                                                                          .ComponentFormulationLayout = New AssignedFormulationTypeLayoutDTO With {.LayoutType = RnD.Common.Enums.LayoutType.ComponentListComponents},
                                                                          .GridFormultaionLayout = New AssignedFormulationTypeLayoutDTO With {.LayoutType = RnD.Common.Enums.LayoutType.FormulationList}}

            AssignedLayouts.Update(lLastRequestTemplate.AssignedFormulationLayout, lEmptyLayouts, lLastRequestTemplate.ID, lLastRequestTemplate.ObjectVersion)

            ' lOldVersion is the version GetFull actually loaded, which differs from aVersion when
            ' aVersion was -1.
            Favorites.CopyFavorites(aId.Value, lOldVersion.Value, lLastRequestTemplate.ID, lLastRequestTemplate.ObjectVersion)
            ' Translation copy rule: copying from version 2 with next version 3 gives a difference
            ' of 1, so nothing is copied. Copying from version 2 with next version 5 gives 3, so
            ' version 2's language rows are duplicated onto version 5.
            If (lLastRequestTemplate.ObjectVersion - aVersion) > 1 Then
                AddTranslationsToStandardProperties(aId, aVersion, lLastRequestTemplate.ObjectVersion)
            End If
            Return lLastRequestTemplate
        End Function

        ''' <summary>
        ''' Returns the one version of the template that is modifiable and whose ACTIVE flag is
        ''' NotSpecified, mapped to a full DTO without its related lists. Nothing means no such
        ''' version exists, and more than one match throws from SingleOrDefault. aId must have a
        ''' value.
        ''' </summary>
        <Title>
        Friend Function GetEditableVersion(aId As Decimal?) As RequestTemplateFullDTO Implements IRequestTemplate.GetEditableVersion
            Dim lRt As RequestTemplateRecord = Session.Context.RndvRt.SingleOrDefault(Function(x) x.RT = aId.Value AndAlso x.ALLOW_MODIFY = AllowModify.Yes AndAlso x.ACTIVE = RnD.Common.Enums.ThreeState.NotSpecified)
            If lRt IsNot Nothing Then
                Dim lRtDto As New RequestTemplateFullDTO
                CustomMapper.Map(lRt, lRtDto)
                Return lRtDto
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Wraps every request class except "RQ" in a hierarchy DTO. Unlike
        ''' GetRequestClassHierarchy, it keeps "TR", loads no translations and does not sort.
        ''' </summary>
        <Title>
        Friend Function GetRequestTypes() As RequestClassHierarchyDTO Implements IRequestTemplate.GetRequestTypes
            Dim lRequestClassHierarchyDTO As New RequestClassHierarchyDTO()

            lRequestClassHierarchyDTO.RequestClasses = Session.Context.RndvRtCl.Where(Function(x) x.RT_CL <> "RQ").Select(CustomMapper.RndvRtCl_Dto).ToList()
            Return lRequestClassHierarchyDTO
        End Function

        ''' <summary>
        ''' Chooses which request classes to list from licenses and a functional right. With either
        ''' quality license and the quality-tab right, every class is returned. With a license but
        ''' without the right, "TR" is dropped. With neither license, both "TR" and "RQ" are
        ''' dropped. aUseDefaultLanguage only switches the projection to the default-language
        ''' mapping.
        ''' </summary>
        <Title>
        Friend Function GetRequestClasses(Optional ByVal aUseDefaultLanguage As Boolean = False) As List(Of RequestClassDTO) Implements IRequestTemplate.GetRequestClasses
            Dim lRequestClassList As List(Of RequestClassDTO) = New List(Of RequestClassDTO)
            ' The authorization check runs before the license test, so it is evaluated even when
            ' its result is not used.
            Dim lHasQualityPermissionRights As Boolean = New EF.Authorization.Authorized(Session).CheckAuthorization(RnD.Common.Enums.FunctionalAccessRights.APPLIC.Suite, RnD.Common.Enums.FunctionalAccessRights.FEATURE.TaskManagement, RnD.Common.Enums.FunctionalAccessRights.TOPIC.Taskmgmt_QualityTab)
            If Session.Licenses.RnDSuiteQualityManagement OrElse Session.Licenses.RnDSuiteQualityTask Then
                If lHasQualityPermissionRights Then
                    If aUseDefaultLanguage = False Then
                        lRequestClassList = Session.Context.RndvRtCl.Select(CustomMapper.RndvRtCl_Dto).ToList()

                    Else
                        lRequestClassList = Session.Context.RndvRtCl.Select(CustomMapper.RndvRtCl_Default_Dto).ToList()
                    End If
                Else
                    If aUseDefaultLanguage = False Then
                        lRequestClassList = Session.Context.RndvRtCl.Where(Function(x) x.RT_CL <> "TR").Select(CustomMapper.RndvRtCl_Dto).ToList()

                    Else
                        lRequestClassList = Session.Context.RndvRtCl.Where(Function(x) x.RT_CL <> "TR").Select(CustomMapper.RndvRtCl_Default_Dto).ToList()
                    End If
                End If

            ElseIf aUseDefaultLanguage = False Then
                lRequestClassList = Session.Context.RndvRtCl.Where(Function(x) x.RT_CL <> "TR" AndAlso x.RT_CL <> "RQ").Select(CustomMapper.RndvRtCl_Dto).ToList()

            Else
                lRequestClassList = Session.Context.RndvRtCl.Where(Function(x) x.RT_CL <> "TR" AndAlso x.RT_CL <> "RQ").Select(CustomMapper.RndvRtCl_Default_Dto).ToList()
            End If


            Return lRequestClassList
        End Function

        ''' <summary>
        ''' Builds the editable class list: every class except "RQ" and "TR", each with its
        ''' translations and localizable properties attached, then ordered by Description in memory.
        ''' This is the shape UpdateRequestClassHierarchy takes as its old and new states.
        ''' </summary>
        <Title>
        Friend Function GetRequestClassHierarchy() As RequestClassHierarchyDTO Implements IRequestTemplate.GetRequestClassHierarchy
            Dim lRtClDto As New RequestClassHierarchyDTO()


            lRtClDto.RequestClasses = Session.Context.RndvRtCl.
                Where(Function(x) x.RT_CL <> "RQ" And x.RT_CL <> "TR").
                Select(CustomMapper.RndvRtCl_Dto).
                ToList()

            'Populate RTCl translations with correct data
            For Each lRequestClass As RequestClassDTO In lRtClDto.RequestClasses
                lRequestClass.Translations = MultiLanguage.GetTranslations(lRequestClass)
                lRequestClass.LocalizableProperties = MultiLanguage.GetProperties(lRequestClass)
            Next

            ' Sorting runs after translations are loaded, on the Description the mapping produced.
            ' A list of zero or one item is left as is.
            If lRtClDto.RequestClasses.Count > 1 Then lRtClDto.RequestClasses = lRtClDto.RequestClasses.OrderBy(Function(x) x.Description).ToList

            Return lRtClDto

        End Function

        ''' <summary>
        ''' Returns a deferred query over active templates of class "TR" whose description or short
        ''' description contains the filter. Both sides are lower-cased, so the match ignores case.
        ''' A null or empty filter becomes an empty string, which every non-null text contains, so
        ''' all active "TR" templates come back.
        ''' </summary>
        <Title>
        Public Function GetActiveTrainingRequestTemplates(aFilter As String) As IQueryable(Of RequestTemplateHeaderDTO) Implements IRequestTemplate.GetActiveTrainingRequestTemplates

            Dim lFilter As String = If(String.IsNullOrEmpty(aFilter), "", aFilter).ToLower()

            Return Session.Context.RndvRt.
                Where(Function(x) x.RT_CL = "TR" AndAlso
                                   x.ACTIVE = RnD.Common.Enums.ThreeState.Yes AndAlso
                                   (x.DESCRIPTION.ToLower.Contains(lFilter) Or x.SHORT_DESC.ToLower.Contains(lFilter))).
                Select(CustomMapper.RndvRt_Dto)

        End Function

        ''' <summary>
        ''' Prepares an unsaved DTO for a brand-new template, with defaults taken from configuration
        ''' tables; no record is added to the context. The object definition for RequestTemplate
        ''' supplies the life cycle and logging flag. The first transition out of status 1000002 in
        ''' that life cycle supplies the starting status, and that status supplies the ACTIVE and
        ''' ALLOW_MODIFY flags. Every lookup except the life-cycle definition is dereferenced
        ''' without a check, so each must find a row.
        ''' </summary>
        <Title>
        Friend Function CreateRequestTemplate() As RequestTemplateFullDTO Implements IRequestTemplate.CreateRequestTemplate
            Dim lNewRequestTemplateDto As New RequestTemplateFullDTO()
            Dim lRequestTemplate As RequestTemplateRecord = New RequestTemplateRecord

            Dim lDefinition As RndvObjects = (From lDef In Session.Context.RndvObjects
                                              Where lDef.OBJECT = RnD.Common.Enums.ObjectType.RequestTemplate
                                              Select lDef).FirstOrDefault()
            Dim lDefaultLifeCycleDefinition As RndvObjects = Session.Context.RndvObjects.Where(Function(lDefaultLifeCycle) lDefaultLifeCycle.OBJECT = RnD.Common.Enums.ObjectType.LifeCycle).FirstOrDefault()
            Dim lFirstLifeCycleStateTransition As RndvLcTr = (From lSs In Session.Context.RndvLcTr
                                                          Where lSs.LC = lDefinition.DEF_LC AndAlso lSs.SS_FROM = 1000002
                                                          Select lSs).FirstOrDefault()
            Dim lDefaultDynamicFlags As RndvSs = (From lFlags In Session.Context.RndvSs
                                                  Where lFlags.SS = lFirstLifeCycleStateTransition.SS_TO
                                                  Select lFlags).FirstOrDefault()
            Dim lDefaultLifeCycleVersion As RndvLc = (From lLifeCycle In Session.Context.RndvLc
                                                      Where lLifeCycle.LC = lDefinition.DEF_LC And lLifeCycle.ACTIVE = RnD.Common.Enums.ThreeState.Yes
                                                      Select lLifeCycle).FirstOrDefault()

            ' A real ID is drawn from the sequence now, so this DTO does not carry the ID 0 that
            ' UpdateRequestTemplate treats as a first save.
            lRequestTemplate.RT = SequenceGenerator.GetSequence(Of RequestTemplateRecord)()
            lRequestTemplate.ACTIVE = lDefaultDynamicFlags.ACTIVE
            lRequestTemplate.ALLOW_MODIFY = lDefaultDynamicFlags.ALLOW_MODIFY
            lRequestTemplate.ALLOW_ANY_ST = RnD.Common.Enums.ThreeState.Yes.GetDescription()
            ' RQ_LC uses null propagation, so a missing life-cycle object definition leaves it
            ' Nothing; InsertRequestTemplate later substitutes 1000006 for a missing value.
            lRequestTemplate.RQ_LC = lDefaultLifeCycleDefinition?.DEF_LC
            lRequestTemplate.AR = RnD.Common.Enums.AccessRight.Write
            lRequestTemplate.LC = lDefinition.DEF_LC
            lRequestTemplate.LC_VERSION = lDefaultLifeCycleVersion.VERSION
            lRequestTemplate.LOG_HS = lDefinition.LOG_HS
            lRequestTemplate.SS = lFirstLifeCycleStateTransition.SS_TO
            lRequestTemplate.VERSION = 1
            lRequestTemplate.INHERIT_AU = RnD.Common.Enums.ThreeState.Yes
            lRequestTemplate.HAS_FORMULAWORKBENCH = RnD.Common.Enums.NullableBool.True

            CustomMapper.Map(lRequestTemplate, lNewRequestTemplateDto)

            ' LifeCycleDescription is set after the mapping because it comes from the life-cycle
            ' row, not from the template record.
            lNewRequestTemplateDto.LifeCycleDescription = lDefaultLifeCycleVersion.NAME

            Dim lAccessRightsManager As New AccessRight.AccessRightsManager(Session)

            lNewRequestTemplateDto.Attributes = New List(Of AttributeDTO)
            lNewRequestTemplateDto.LocationTypes = New List(Of LocationTypeDTO)
            ' Access rights start from the initial set for the RequestTemplate object type, while
            ' attributes and location types start empty.
            lNewRequestTemplateDto.AccessRights = lAccessRightsManager.GetInitialAccessRights(RnD.Common.Enums.ObjectType.RequestTemplate)
            ' Three bare layouts, one for each LayoutType, the same set CreateNewVersion passes as
            ' its old layout state.
            lNewRequestTemplateDto.AssignedFormulationLayout = New AssignedFormulationTypeLayouts With {.NodeFormulationLayout = New AssignedFormulationTypeLayoutDTO With {.LayoutType = RnD.Common.Enums.LayoutType.FormulationNode},
                                                                                       .ComponentFormulationLayout = New AssignedFormulationTypeLayoutDTO With {.LayoutType = RnD.Common.Enums.LayoutType.ComponentListComponents},
                                                                                       .GridFormultaionLayout = New AssignedFormulationTypeLayoutDTO With {.LayoutType = RnD.Common.Enums.LayoutType.FormulationList}}
            Return lNewRequestTemplateDto
        End Function

        ''' <summary>
        ''' Saves an edited template by comparing the new DTO with the old one. A version-1 DTO with
        ''' ID 0 is a first save: it gets a real ID, its frequency counters are reset, and every old
        ''' collection is replaced by an empty list so all items are inserted. Otherwise the stored
        ''' row must be modifiable, though a row with Write access may still have only its
        ''' translations saved. The header is written when the comparison finds differences,
        ''' followed by each collection, the translations and, for a changed ID, the favorites.
        ''' </summary>
        <Title>
        Friend Sub UpdateRequestTemplate(aNewRequestTemplate As RequestTemplateFullDTO, aOldRequestTemplate As RequestTemplateFullDTO) Implements IRequestTemplate.UpdateRequestTemplate

            Dim lSkipFirstVersion As Boolean = False
            Dim lComparison As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(RequestTemplateFullDTO))

            ' ObjectVersion.Value and ID.Value are read unguarded, so both must be set on the new
            ' DTO.
            If aNewRequestTemplate.ObjectVersion.Value = 1 Then
                If aNewRequestTemplate.ID.Value = 0 Then
                    aNewRequestTemplate.ID = SequenceGenerator.GetSequence(Of RequestTemplateRecord)()
                    ResetAFCounters(aNewRequestTemplate)
                    lSkipFirstVersion = True
                End If
            End If

            If Not lSkipFirstVersion Then
                ' The editability check reads the stored row for the old DTO's ID and version. If
                ' no such row exists, lEditableRt is Nothing and the edit proceeds.
                Dim lEditableRt As HasComputedAllowModify = Session.Context.RndvRt.
                    Where(Function(lRt) lRt.RT = aOldRequestTemplate.ID AndAlso lRt.VERSION = aOldRequestTemplate.ObjectVersion).
                    Select(Function(lRt) New HasComputedAllowModify() With {.StatusAllowModify = lRt.ALLOW_MODIFY, .AccessRight = lRt.AR}).
                    SingleOrDefault()

                ' Outcomes for a stored row that is not modifiable. An access right other than
                ' Write throws ReadOnlyItem. Write with changed translations saves only the
                ' translations and returns before any header or collection update. Write with
                ' unchanged translations throws ReadOnlyItem.
                If lEditableRt IsNot Nothing AndAlso lEditableRt.AllowModify <> AllowModify.Yes Then
                    If lEditableRt.AccessRight <> RnD.Common.Enums.AccessRight.Write Then
                        Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                    Else
                        Dim lDifferences As IEnumerable(Of Difference) = lComparison.Compare(aNewRequestTemplate.Translations, aOldRequestTemplate.Translations).Differences

                        If lDifferences.Any Then 'Check changes of translations
                            MultiLanguage.UpdateTranslations(aNewRequestTemplate)
                            Return
                        Else
                            Throw New BusinessException(GetTranslatedException("ReadOnlyItem")) 'Throw exception if no changes were found
                        End If
                    End If
                End If
            End If

            ' The full comparison uses the comparer configured for RequestTemplateFullDTO.
            ' UpdateRequestTemplateRecord applies its Differences, and an unchanged header is not
            ' touched.
            Dim lResult As ComparisonResult = lComparison.Compare(aNewRequestTemplate, aOldRequestTemplate)
            If lResult.Differences.Any Then
                UpdateRequestTemplateRecord(aNewRequestTemplate, lResult, aOldRequestTemplate)
            End If

            ' This lookup follows the header step, which may just have added the row, and gives
            ' Attributes.Update the record to attach to. Each collection update below turns a
            ' Nothing list into an empty one and ignores the old list on a first save.
            Dim lRndvRt As RequestTemplateRecord = Session.Context.RndvRt.FindFast(Session.Context, aNewRequestTemplate.ID, aNewRequestTemplate.ObjectVersion)
            Attributes.Update(If(aNewRequestTemplate.Attributes IsNot Nothing, aNewRequestTemplate.Attributes.ToList(), New List(Of AttributeDTO)), If(aOldRequestTemplate.Attributes IsNot Nothing AndAlso Not lSkipFirstVersion, aOldRequestTemplate.Attributes.ToList, New List(Of AttributeDTO)), lRndvRt)

            ' On a first save, info profiles with present but empty attribute lists are filled
            ' from stored headers before the profile collection is written.
            If lSkipFirstVersion Then
                TryPopulateAttributes(aNewRequestTemplate)
            End If

            'LOCATIONS
            Locations.Update(If(aNewRequestTemplate.LocationTypes IsNot Nothing, aNewRequestTemplate.LocationTypes.ToList(), New List(Of LocationTypeDTO)), If(aOldRequestTemplate.LocationTypes IsNot Nothing AndAlso Not lSkipFirstVersion, aOldRequestTemplate.LocationTypes.ToList, New List(Of LocationTypeDTO)), aNewRequestTemplate.ObjectType, aNewRequestTemplate.ID, aNewRequestTemplate.ObjectVersion)

            'SAMPLE_TYPE_TYPE
            If aNewRequestTemplate.CONTEXT.Equals(aOldRequestTemplate.CONTEXT) Then
                ' With an unchanged CONTEXT, the new sample types are validated against it. A
                ' changed CONTEXT replaces them with an empty sequence, so SampleTypes.Update sees
                ' no new items against the old ones. CONTEXT must not be Nothing on the new DTO,
                ' because Equals is called on it.
                SampleTypes.ValidateSampleTypes(aNewRequestTemplate.CONTEXT, If(aNewRequestTemplate.SampleTypes IsNot Nothing, aNewRequestTemplate.SampleTypes.ToList(), New List(Of RequestTemplateSampleTypeFullDTO)))
            Else
                aNewRequestTemplate.SampleTypes = Enumerable.Empty(Of RequestTemplateSampleTypeFullDTO)
            End If

            SampleTypes.Update(If(aNewRequestTemplate.SampleTypes IsNot Nothing, aNewRequestTemplate.SampleTypes.ToList(), New List(Of RequestTemplateSampleTypeFullDTO)), If(aOldRequestTemplate.SampleTypes IsNot Nothing AndAlso Not lSkipFirstVersion, aOldRequestTemplate.SampleTypes.ToList, New List(Of RequestTemplateSampleTypeFullDTO)), aNewRequestTemplate.ID, aNewRequestTemplate.ObjectVersion)

            'Info Profile types
            InfoProfiles.Update(If(aNewRequestTemplate.InfoProfiles IsNot Nothing, aNewRequestTemplate.InfoProfiles.ToList(), New List(Of RequestTemplateInfoProfileFullDTO)), If(aOldRequestTemplate.InfoProfiles IsNot Nothing AndAlso Not lSkipFirstVersion, aOldRequestTemplate.InfoProfiles.ToList, New List(Of RequestTemplateInfoProfileFullDTO)), aNewRequestTemplate.ID, aNewRequestTemplate.ObjectVersion)
            ChildRequests.Update(If(aNewRequestTemplate.ChildRequests IsNot Nothing, aNewRequestTemplate.ChildRequests.ToList(), New List(Of RequestTemplateRequestTemplateFullDTO)), If(aOldRequestTemplate.ChildRequests IsNot Nothing AndAlso Not lSkipFirstVersion, aOldRequestTemplate.ChildRequests.ToList, New List(Of RequestTemplateRequestTemplateFullDTO)), aNewRequestTemplate.ID, aNewRequestTemplate.ObjectVersion)

            'Access Rights
            AccessRights.Update(If(aNewRequestTemplate.AccessRights IsNot Nothing, aNewRequestTemplate.AccessRights, New List(Of AccessRightDTO)), If(aOldRequestTemplate.AccessRights IsNot Nothing AndAlso Not lSkipFirstVersion, aOldRequestTemplate.AccessRights, New List(Of AccessRightDTO)), aNewRequestTemplate.ID, aNewRequestTemplate.ObjectVersion)

            'Assigned layouts
            AssignedLayouts.Update(If(aNewRequestTemplate.AssignedFormulationLayout IsNot Nothing, aNewRequestTemplate.AssignedFormulationLayout, New AssignedFormulationTypeLayouts), If(aOldRequestTemplate.AssignedFormulationLayout IsNot Nothing AndAlso Not lSkipFirstVersion, aOldRequestTemplate.AssignedFormulationLayout, New AssignedFormulationTypeLayouts), aNewRequestTemplate.ID, aNewRequestTemplate.ObjectVersion)

            ' Header translations are saved after every collection update.
            MultiLanguage.UpdateTranslations(aNewRequestTemplate)

            ' The IDs differ when a first save drew a new ID or when the caller passed two
            ' different templates; favorites then move from the old ID and version to the new
            ' ones.
            If aNewRequestTemplate.ID <> aOldRequestTemplate.ID Then
                Favorites.CopyFavorites(aOldRequestTemplate.ID, aOldRequestTemplate.ObjectVersion, aNewRequestTemplate.ID, aNewRequestTemplate.ObjectVersion)
            End If

        End Sub

        ''' <summary>
        ''' Deletes every old request class whose RequestType no longer appears in the new list,
        ''' together with all its language rows. WHAT is set before RemoveFast, so the removed row
        ''' carries the deletion marker. SingleOrDefault throws if the new list holds the same
        ''' RequestType twice. The stored row must exist because it is dereferenced.
        ''' </summary>
        <Title>
        Private Sub RemoveRequestClasses(ByVal aNewRequestClasses As IEnumerable(Of RequestClassDTO), ByVal aOldRequestClasses As IEnumerable(Of RequestClassDTO))

            For Each lOldRtClRequestType As RequestClassDTO In aOldRequestClasses
                If aNewRequestClasses.Select(Function(lRt) lRt).Where(Function(lRt) lRt.RequestType = lOldRtClRequestType.RequestType).SingleOrDefault() Is Nothing Then
                    Dim lRtDefinition As RndvRtCl = Session.Context.RndvRtCl.Where(Function(lRt) lRt.RT_CL = lOldRtClRequestType.RequestType).SingleOrDefault()
                    lRtDefinition.WHAT = RnD.Common.Enums.What.RequestClassDeleted.ToString
                    Session.Context.RndvRtCl.RemoveFast(Session.Context, lRtDefinition)
                    Dim lLangs As List(Of RndvRtClLang) = Session.Context.RndvRtClLang.Where(Function(lang) lang.RT_CL = lOldRtClRequestType.RequestType).ToList

                    For Each lLang In lLangs
                        Session.Context.RndvRtClLang.RemoveFast(Session.Context, lLang)
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Loads every template of the given class. Returns False when at least one exists and True
        ''' when none does; for example, a class used by two templates yields False.
        ''' </summary>
        <Title>
        Friend Function HasRequestTemplates(aRequestClassType As String) As Boolean Implements IRequestTemplate.HasRequestTemplates
            Dim lHasRequestTemplates As List(Of RequestTemplateRecord) = Session.Context.RndvRt.Where(Function(x) x.RT_CL = aRequestClassType).ToList
            If lHasRequestTemplates IsNot Nothing AndAlso lHasRequestTemplates.Count > 0 Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Walks the new classes in order and pairs each with the old class at the same index. Both
        ''' lists must therefore share an order, and the old list must be at least as long, or
        ''' ElementAt throws. Returns False at the first pair whose translations compare equal, and
        ''' True only when every pair differs; an empty new list returns True.
        ''' </summary>
        <Title>
        Private Function UpdateTranslations(ByVal aNewRequestClasses As IEnumerable(Of RequestClassDTO), ByVal aOldRequestClasses As IEnumerable(Of RequestClassDTO)) As Boolean
            Dim lResult As Boolean
            Dim lComparison As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(TranslationDTO))
            Dim lCounter As Integer = 0


            For Each lRtype As RequestClassDTO In aNewRequestClasses

                If Not lComparison.Compare(lRtype.Translations, aOldRequestClasses.ElementAt(lCounter).Translations).Differences.Any Then
                    lResult = False
                    Return lResult
                End If
                lCounter = lCounter + 1

            Next
            lResult = True
            Return lResult
        End Function

        ''' <summary>
        ''' Applies an edited class list: removed classes are deleted, existing ones get a new
        ''' description, unknown ones are added, and translations are saved for each class.
        ''' </summary>
        <Title>
        Public Sub UpdateRequestClassHierarchy(aNewRequestClassHierarchy As RequestClassHierarchyDTO, aOldRequestClassHierarchy As RequestClassHierarchyDTO) Implements IRequestTemplate.UpdateRequestClassHierarchy
            Dim lComparison As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(RequestClassDTO))
            ' Work happens when the class lists differ, or else when UpdateTranslations finds any
            ' class whose translations are unchanged at the same index. OrElse calls
            ' UpdateTranslations only when the lists compare equal. The update is skipped only
            ' when the lists are equal and every class's translations differ.
            Dim lResult As ComparisonResult = lComparison.Compare(aNewRequestClassHierarchy.RequestClasses, aOldRequestClassHierarchy.RequestClasses)


            'Avoid Exception if user tries to update a record
            If Not lResult.AreEqual OrElse Not UpdateTranslations(aNewRequestClassHierarchy.RequestClasses, aOldRequestClassHierarchy.RequestClasses) Then


                RemoveRequestClasses(aNewRequestClassHierarchy.RequestClasses, aOldRequestClassHierarchy.RequestClasses)
                For Each lNewRtClRequestType As RequestClassDTO In aNewRequestClassHierarchy.RequestClasses
                    ' FindFast looks the class up by its RequestType code. A hit with a changed
                    ' description is remapped and flagged TRANSFERRED with a fresh UTC
                    ' LAST_MODIFIED; a hit with the same description is left alone.
                    Dim lRTClDefinition As RndvRtCl = Session.Context.RndvRtCl.FindFast(Session.Context, lNewRtClRequestType.RequestType)
                    If lRTClDefinition IsNot Nothing Then 'Update
                        If lNewRtClRequestType.Description <> lRTClDefinition.DESCRIPTION Then

                            CustomMapper.Map(lNewRtClRequestType, lRTClDefinition)
                            lRTClDefinition.TRANSFERRED = RnD.Common.Enums.NullableBool.True
                            lRTClDefinition.LAST_MODIFIED = DateTime.UtcNow
                            lRTClDefinition.WHAT = RnD.Common.Enums.What.RequestClassDescriptionModified.ToString()
                        End If
                    Else 'New
                        ' A new class is added with TRANSFERRED set, history logging off and a
                        ' DefinitionCreated marker.
                        Dim lRndvRt = New RndvRtCl With {.DESCRIPTION = lNewRtClRequestType.Description, .RT_CL = lNewRtClRequestType.RequestType, .TRANSFERRED = RnD.Common.Enums.NullableBool.True, .LAST_MODIFIED = DateTime.UtcNow, .WHAT = RnD.Common.Enums.What.DefinitionCreated.ToString(), .LOG_HS = RnD.Common.Enums.NullableBool.False}
                        Session.Context.RndvRtCl.AddFast(Session.Context, lRndvRt)
                    End If


                    ' Old and new classes are matched here by RequestType, not by position as in
                    ' UpdateTranslations. A translation change on an existing class only refreshes
                    ' LAST_MODIFIED and TRANSFERRED on the row found above.
                    Dim lOldRTCl As RequestClassDTO = aOldRequestClassHierarchy.RequestClasses.FirstOrDefault(Function(x) x.RequestType = lNewRtClRequestType.RequestType)

                    If lOldRTCl IsNot Nothing Then 'Translation Control
                        Dim lTranslationComparison As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(TranslationDTO))
                        Dim lTranslationResult As ComparisonResult = lTranslationComparison.Compare(lNewRtClRequestType.Translations, lOldRTCl.Translations)
                        If Not lTranslationResult.AreEqual Then
                            lRTClDefinition.LAST_MODIFIED = DateTime.UtcNow
                            lRTClDefinition.TRANSFERRED = RnD.Common.Enums.NullableBool.True
                        End If
                    End If

                    ' Translations are written for every class in the new list, whether changed or
                    ' not.
                    MultiLanguage.UpdateTranslations(lNewRtClRequestType)

                Next
            End If
        End Sub

        ''' <summary>
        ''' Sets the last-scheduled moment on one stored template version through ObjectPlanner,
        ''' using the record's own access right, and marks WHAT as LastScheduledUpdated. The record
        ''' must exist, because lRt.AR is read from it.
        ''' </summary>
        <Title>
        Friend Sub UpdateLastScheduled(aRequestTemplateId As Decimal, aRequestTemplateVersion As Decimal, aLastScheduled As DateTimeOffset?) Implements IRequestTemplate.UpdateLastScheduled
            Dim lRt As RequestTemplateRecord = Session.Context.RndvRt.FindFast(Session.Context, aRequestTemplateId, aRequestTemplateVersion)

            ObjectPlanner.UpdateLastScheduled(Of RnD.Model.IRequestType, RequestTemplateFullDTO)(lRt, aLastScheduled, lRt.AR)
            lRt.WHAT = RnD.Common.Enums.What.LastScheduledUpdated.ToString()

        End Sub

        ''' <summary>
        ''' Loads info-profile attributes from stored headers for each profile whose attribute list
        ''' is present but empty; a Nothing list stays Nothing. InfoProfiles itself must not be
        ''' Nothing, because For Each over Nothing throws.
        ''' </summary>
        <Title>
        Private Sub TryPopulateAttributes(aRequestTemplate As RequestTemplateFullDTO)
            If aRequestTemplate IsNot Nothing Then
                For Each infoProfile As RequestTemplateInfoProfileFullDTO In aRequestTemplate.InfoProfiles
                    If infoProfile.Attributes IsNot Nothing AndAlso Not infoProfile.Attributes.Any Then
                        infoProfile.Attributes = RequestTemplateInfoProfileAttributes.GetHeaders(infoProfile.RT, infoProfile.Version, infoProfile.IP, infoProfile.IP_Version, infoProfile.Sequence)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes the header row for the new DTO's ID and version. When no row exists, the DTO is
        ''' inserted instead, and the caller's old DTO loses its access rights, so the later
        ''' AccessRights.Update in UpdateRequestTemplate adds all of them. When a row exists, its
        ''' stored values are mapped to a DTO, the compared differences are laid over it, and the
        ''' result is mapped back with defaults normalized.
        ''' </summary>
        <Title>
        Private Sub UpdateRequestTemplateRecord(aRequestTemplateDto As RequestTemplateFullDTO, aComparisonResult As ComparisonResult, aOldRequestTemplate As RequestTemplateFullDTO)
            Dim lRequestTemplate As RequestTemplateRecord = Session.Context.RndvRt.FindFast(Session.Context, aRequestTemplateDto.ID, aRequestTemplateDto.ObjectVersion)

            If lRequestTemplate Is Nothing Then
                aOldRequestTemplate.AccessRights = New List(Of AccessRightDTO)
                ' The same ID inserts a new template logged as created. A different ID passes the
                ' old DTO, so the insert is logged as a copy of it.
                If aRequestTemplateDto.ID = aOldRequestTemplate.ID Then
                    InsertRequestTemplate(aRequestTemplateDto, Nothing, Nothing)
                Else
                    InsertRequestTemplate(aRequestTemplateDto, Nothing, aOldRequestTemplate)
                End If
                Return
            End If

            Dim lRequestTemplateDto As New RequestTemplateFullDTO
            CustomMapper.Map(lRequestTemplate, lRequestTemplateDto)

            Dim lPropertyName As String = "RequestLifeCycle"
            ' A changed RequestLifeCycle also sets RequestLifeCycleVersion to that life cycle's
            ' active version, looked up with -1.
            If aComparisonResult.Differences.Any(Function(x) x.PropertyName.Equals(lPropertyName)) Then
                Dim lLifeCycleVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(aRequestTemplateDto.RequestLifeCycle, -1)
                lRequestTemplateDto.RequestLifeCycleVersion = lLifeCycleVersion
            End If

            ExtensionMethods.ExtensionMethods.SetObjectDifferenceOnly(aComparisonResult, lRequestTemplateDto)
            CustomMapper.Map(lRequestTemplateDto, lRequestTemplate)

            ' Normalization: INHERIT_AU NotSet becomes Yes, and INVERT_FREQ Undefined becomes
            ' True. ADD_STPP and ALLOW_ANY_ST keep Yes or NotSpecified and turn any other value
            ' into Yes; for example, NotSet becomes Yes. A count-based frequency forces FREQ_UNIT
            ' to "rq".
            lRequestTemplate.INHERIT_AU = If(lRequestTemplate.INHERIT_AU = ThreeState.NotSet, ThreeState.Yes, lRequestTemplate.INHERIT_AU)
            lRequestTemplate.INVERT_FREQ = If(lRequestTemplate.INVERT_FREQ = NullableBool.Undefined, NullableBool.True, lRequestTemplate.INVERT_FREQ)
            lRequestTemplate.ADD_STPP = If(aRequestTemplateDto.AddSampleTypeParameterProfile = ThreeState.Yes OrElse aRequestTemplateDto.AddSampleTypeParameterProfile = ThreeState.NotSpecified, aRequestTemplateDto.AddSampleTypeParameterProfile, ThreeState.Yes)
            ' ALLOW_ANY_ST holds the description text of a ThreeState value, so it is compared and
            ' set as a string. AllowAnySampleType must not be Nothing, because Equals is called on
            ' it.
            lRequestTemplate.ALLOW_ANY_ST = If(aRequestTemplateDto.AllowAnySampleType.Equals(ThreeState.Yes.GetDescription()) OrElse aRequestTemplateDto.AllowAnySampleType.Equals(ThreeState.NotSpecified.GetDescription()), aRequestTemplateDto.AllowAnySampleType, ThreeState.Yes.GetDescription())
            lRequestTemplate.FREQ_UNIT = If(lRequestTemplate.FREQ_TP = FrequencyType.CountBased, "rq", lRequestTemplate.FREQ_UNIT)
            lRequestTemplate.WHAT = What.LastScheduledUpdated.ToString()

            ' The tracked entity's current values are set from the entity itself, after the
            ' mapping above changed its properties.
            Session.Context.Entry(lRequestTemplate).CurrentValues.SetValues(lRequestTemplate)
        End Sub

        ''' <summary>
        ''' Maps the DTO to a new record and rejects it if another template ID already uses the same
        ''' short description, ignoring case. It then fills status and life-cycle defaults, records
        ''' the audit marker and adds the record to the context. aBaseEntityVersion marks a new
        ''' version of an existing template, and aOldRequestTemplateDto marks a copy.
        ''' </summary>
        Private Sub InsertRequestTemplate(aNewRequestTemplateDto As RequestTemplateFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldRequestTemplateDto As RequestTemplateFullDTO = Nothing)
            Dim lNewRequestTemplate As New RequestTemplateRecord
            CustomMapper.Map(aNewRequestTemplateDto, lNewRequestTemplate)

            ' The duplicate check runs in a separate session created from the current one. Rows
            ' with the same RT are excluded, so other versions of this template may share the
            ' short description.
            Using lSession As ISession(Of RnDConnection) = Factory.SessionFactoryLocator.Factory.Create(Session)
                If (From lRt In lSession.Context.RndvRt
                    Where lRt.SHORT_DESC.ToLower() = lNewRequestTemplate.SHORT_DESC.ToLower() AndAlso lRt.RT <> lNewRequestTemplate.RT
                    Select lRt).ToList().Any() Then
                    Throw New BusinessException(String.Format(GetTranslatedException("SameObjectShortDesc")))
                End If
            End Using

            ' Status 1000003 must exist exactly once, or Single throws. Its ALLOW_MODIFY and
            ' ACTIVE flags become those of the new row.
            Dim lStatus As RndvSs = (From lSs In Session.Context.RndvSs
                                     Where lSs.SS = 1000003
                                     Select lSs).Single()

            lNewRequestTemplate.ALLOW_MODIFY = lStatus.ALLOW_MODIFY
            lNewRequestTemplate.ACTIVE = lStatus.ACTIVE
            lNewRequestTemplate.INHERIT_AU = If(lNewRequestTemplate.INHERIT_AU = ThreeState.NotSet, ThreeState.Yes, lNewRequestTemplate.INHERIT_AU)
            lNewRequestTemplate.INVERT_FREQ = If(lNewRequestTemplate.INVERT_FREQ = NullableBool.Undefined, NullableBool.True, lNewRequestTemplate.INVERT_FREQ)
            lNewRequestTemplate.SS = 1000003D
            ' Missing life cycles default to 1000006. Both life-cycle versions are then set to the
            ' active version of whichever life cycle was chosen.
            lNewRequestTemplate.RQ_LC = If(lNewRequestTemplate.RQ_LC.HasValue, lNewRequestTemplate.RQ_LC, 1000006D)
            lNewRequestTemplate.LC = If(lNewRequestTemplate.LC.HasValue, lNewRequestTemplate.LC, 1000006D)

            Dim lLifeCycleVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lNewRequestTemplate.LC, -1)
            Dim lRequestLifeCycleVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lNewRequestTemplate.RQ_LC, -1)
            lNewRequestTemplate.LC_VERSION = lLifeCycleVersion
            lNewRequestTemplate.RQ_LC_VERSION = lRequestLifeCycleVersion

            ' These follow the same ADD_STPP and FREQ_UNIT rules as UpdateRequestTemplateRecord,
            ' so inserted and updated rows get matching defaults.
            lNewRequestTemplate.ADD_STPP = If(aNewRequestTemplateDto.AddSampleTypeParameterProfile = ThreeState.Yes OrElse aNewRequestTemplateDto.AddSampleTypeParameterProfile = ThreeState.NotSpecified, aNewRequestTemplateDto.AddSampleTypeParameterProfile, ThreeState.Yes)
            lNewRequestTemplate.FREQ_UNIT = If(lNewRequestTemplate.FREQ_TP = FrequencyType.CountBased, "rq", lNewRequestTemplate.FREQ_UNIT)

            ' With a base version, the audit description for NewVersionCreated is set, carrying
            ' that base version as a property, before the WHAT branch below runs.
            If aBaseEntityVersion.HasValue Then
                Dim lWhatProperties As New Dictionary(Of String, Object)
                lWhatProperties.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription(), aBaseEntityVersion)
                ExtensionMethods.ExtensionMethods.SetAuditWhatDescription(lNewRequestTemplate, What.NewVersionCreated.GetDescription(), Session, Nothing, lWhatProperties)
            End If

            ' WHAT becomes ObjectCreated when there is no old DTO. Otherwise it becomes
            ' ObjectCopied, and the old DTO is mapped to a record so the audit description can
            ' reference it.
            If aOldRequestTemplateDto Is Nothing Then
                lNewRequestTemplate.WHAT = What.ObjectCreated.GetDescription()
            Else
                lNewRequestTemplate.WHAT = What.ObjectCopied.GetDescription()
                Dim lOldRequestTemplate As New RequestTemplateRecord
                CustomMapper.Map(aOldRequestTemplateDto, lOldRequestTemplate)
                ExtensionMethods.ExtensionMethods.SetAuditWhatDescription(lNewRequestTemplate, lNewRequestTemplate.WHAT, Session, lOldRequestTemplate, Nothing)
            End If

            ' The row is only added to the context; nothing in this class saves it.
            Session.Context.RndvRt.AddFast(Session.Context, lNewRequestTemplate)
        End Sub

        ''' <summary>
        ''' Clears the frequency bookkeeping on child requests, sample types and info profiles:
        ''' LastCount becomes 0, and LastScheduled and LastValue become Nothing. Any list that is
        ''' Nothing is skipped. It is called only on a first save, before those items are inserted.
        ''' </summary>
        <Title>
        Private Sub ResetAFCounters(aRequestTemplate As RequestTemplateFullDTO)
            If aRequestTemplate.ChildRequests IsNot Nothing Then
                For Each oChildActivityFrequency As RequestTemplateRequestTemplateFullDTO In aRequestTemplate.ChildRequests
                    With oChildActivityFrequency
                        .LastCount = 0
                        .LastScheduled = Nothing
                        .LastValue = Nothing
                    End With
                Next
            End If


            If aRequestTemplate.SampleTypes IsNot Nothing Then
                For Each oSampleType As RequestTemplateSampleTypeFullDTO In aRequestTemplate.SampleTypes
                    With oSampleType
                        .LastCount = 0
                        .LastScheduled = Nothing
                        .LastValue = Nothing
                    End With
                Next
            End If

            If aRequestTemplate.InfoProfiles IsNot Nothing Then
                For Each oInfoProfile As RequestTemplateInfoProfileFullDTO In aRequestTemplate.InfoProfiles
                    With oInfoProfile
                        .LastCount = 0
                        .LastScheduled = Nothing
                        .LastValue = Nothing
                    End With
                Next
            End If
        End Sub

        ''' <summary>
        ''' Duplicates every language row of the parent ID and version onto aCurrentVersion, keeping
        ''' RT, LANG_ID and both description texts. Both aParentID and aParentVersion must have
        ''' values.
        ''' </summary>
        <Title>
        Private Sub AddTranslationsToStandardProperties(aParentID As Decimal?, aParentVersion As Decimal?, aCurrentVersion As Decimal?)
            Dim lQuery = Session.Context.RndvRtLang.Where(Function(x) x.RT = aParentID.Value AndAlso x.VERSION = aParentVersion.Value)

            For Each lLangType In lQuery
                Dim newLangType = New RndvRtLang() With {.RT = lLangType.RT,
                                                     .VERSION = aCurrentVersion.Value,
                                                     .LANG_ID = lLangType.LANG_ID,
                                                     .SHORT_DESC = lLangType.SHORT_DESC,
                                                     .DESCRIPTION = lLangType.DESCRIPTION}
                Session.Context.RndvRtLang.Add(newLangType)
            Next
        End Sub

        ''' <summary>
        ''' Each helper below is created on first access, cached in its backing field and reused for
        ''' the life of this object, and all are built around the same session. The two formulation
        ''' helpers come from a new FWB IoC container created on that first access.
        ''' </summary>
        Private mRequestTemplateAssignedLayouts As IFormulationTypeAssignedLayouts
        Private ReadOnly Property AssignedLayouts As IFormulationTypeAssignedLayouts
            Get
                If mRequestTemplateAssignedLayouts Is Nothing Then mRequestTemplateAssignedLayouts = New FWB.Factory.FWBIoCContainer(Session).Instance.FormulationTypeAssignedLayouts
                Return mRequestTemplateAssignedLayouts
            End Get
        End Property

        Private mRequestTemplateFavorites As IFormulationTypeFavorites
        Private ReadOnly Property Favorites As IFormulationTypeFavorites
            Get
                If mRequestTemplateFavorites Is Nothing Then mRequestTemplateFavorites = New FWB.Factory.FWBIoCContainer(Session).Instance.FormulationTypeFavorites
                Return mRequestTemplateFavorites
            End Get
        End Property

        ''' <summary>
        ''' Sample types, info profiles, attributes, locations, child requests and access rights
        ''' each get their own helper built from this session.
        ''' </summary>
        Private mRequestTemplateSampleTypes As RequestTemplateSampleTypes
        Private ReadOnly Property SampleTypes As RequestTemplateSampleTypes
            Get
                If mRequestTemplateSampleTypes Is Nothing Then mRequestTemplateSampleTypes = New RequestTemplateSampleTypes(Session)
                Return mRequestTemplateSampleTypes
            End Get
        End Property

        Private mRequestTemplateInfoProfiles As RequestTemplateInfoProfiles
        Private ReadOnly Property InfoProfiles As RequestTemplateInfoProfiles
            Get
                If mRequestTemplateInfoProfiles Is Nothing Then mRequestTemplateInfoProfiles = New RequestTemplateInfoProfiles(Session)
                Return mRequestTemplateInfoProfiles
            End Get
        End Property

        Private mRequestTemplateAttributes As RequestTemplateAttributes
        Private ReadOnly Property Attributes As RequestTemplateAttributes
            Get
                If mRequestTemplateAttributes Is Nothing Then mRequestTemplateAttributes = New RequestTemplateAttributes(Session)
                Return mRequestTemplateAttributes
            End Get
        End Property

        Private mLocations As Location.LocationLinks
        Private ReadOnly Property Locations As Location.LocationLinks
            Get
                If mLocations Is Nothing Then mLocations = New Location.LocationLinks(Session)
                Return mLocations
            End Get
        End Property

        Private mRequestTemplateRequestTemplate As RequestTemplateRequestTemplates
        Private ReadOnly Property ChildRequests As RequestTemplateRequestTemplates
            Get
                If mRequestTemplateRequestTemplate Is Nothing Then mRequestTemplateRequestTemplate = New RequestTemplateRequestTemplates(Session)
                Return mRequestTemplateRequestTemplate
            End Get
        End Property

        Private mRequestTemplateAccessRights As RequestTemplateAccessRights
        Private ReadOnly Property AccessRights As RequestTemplateAccessRights
            Get
                If mRequestTemplateAccessRights Is Nothing Then mRequestTemplateAccessRights = New RequestTemplateAccessRights(Session)
                Return mRequestTemplateAccessRights
            End Get
        End Property

        ''' <summary>
        ''' ObjectPlanner is used only by UpdateLastScheduled.
        ''' </summary>
        Private mObjectPlanner As ObjectPlanner.ObjectPlanner
        Private ReadOnly Property ObjectPlanner As ObjectPlanner.ObjectPlanner
            Get
                If mObjectPlanner Is Nothing Then
                    mObjectPlanner = New ObjectPlanner.ObjectPlanner(Session)
                End If
                Return mObjectPlanner
            End Get
        End Property

        ''' <summary>
        ''' Reads info-profile attribute headers for CreateNewVersion and TryPopulateAttributes.
        ''' </summary>
        Private mRequestTemplateInfoProfileAttributes As RequestTemplateInfoProfileAttributes
        Private ReadOnly Property RequestTemplateInfoProfileAttributes As RequestTemplateInfoProfileAttributes
            Get
                If mRequestTemplateInfoProfileAttributes Is Nothing Then
                    mRequestTemplateInfoProfileAttributes = New RequestTemplateInfoProfileAttributes(Session)
                End If
                Return mRequestTemplateInfoProfileAttributes
            End Get
        End Property

    End Class
End Namespace
