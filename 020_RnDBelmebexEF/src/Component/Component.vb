' Reads, creates and saves versioned component records, keyed by component number (CP) and
' version, through the session's Entity Framework context. Read methods map a component row to a
' ComponentFullDTO and then fill in its allergen, synonym, group, function, attribute, translation
' and reconstitution data. UpdateComponent is the write path. It compares the new and old DTOs,
' inserts or updates the main row, and then reconciles each child list. A link present only in the
' new list is added, and one present only in the old list is removed, with an audit description
' stamped on each touched entity. Changes are only added to, changed in or removed from the
' context; no method here calls SaveChanges, so persisting them is left to whoever owns the
' session.
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Belmebex.Component
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Belmebex.EF.ComponentList
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF.ExtensionMethods

Namespace Component
    ''' <summary>
    ''' Each version of a component is a separate RndvComp row identified by CP plus VERSION. Its
    ''' child link rows (allergens, synonyms, groups, functions) carry the same CP and VERSION pair.
    ''' </summary>
    Public Class Component
        Inherits BusinessLayer.EF.Base.BusinessObject
        Implements IComponent


        ''' <summary>
        ''' These helpers are created on first use by the matching private properties and reused for
        ''' the life of this instance. All of them except the assembler are built with this object's
        ''' Session, so they share its context.
        ''' </summary>
        Private mComponentMapper As ComponentAssembler
        Private mAllergen As Allergen
        Private mSynonym As Synonym
        Private mGroup As Group
        Private mFunction As [Function]
        Private mAttributes As ComponentAttributes
        Private mIdSequenceGenerator As BusinessLayer.EF.Common.IdSequenceGenerator
        Private mDynamicQuery As BusinessLayer.EF.Common.DynamicQueryHelper
        Private mComponentAllergens As ComponentAllergens

#Region "Constructors"

        ''' <summary>
        ''' The session is handed to the base class, and the lazy helper properties later read it
        ''' back through Session.
        ''' </summary>
        Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region " Private Properties  "

        ''' <summary>
        ''' Used only by UpdateComponent, to draw a fresh component ID when a brand-new component is
        ''' saved.
        ''' </summary>
        Private ReadOnly Property SequenceGenerator As BusinessLayer.EF.Common.IdSequenceGenerator

            Get
                If (mIdSequenceGenerator Is Nothing) Then
                    mIdSequenceGenerator = New BusinessLayer.EF.Common.IdSequenceGenerator(Session)
                End If
                Return mIdSequenceGenerator
            End Get

        End Property

        Private ReadOnly Property ComponentMapper As ComponentAssembler
            Get
                If (mComponentMapper Is Nothing) Then
                    mComponentMapper = New ComponentAssembler()
                End If
                Return mComponentMapper
            End Get
        End Property

        Private ReadOnly Property Allergen As Allergen
            Get
                If (mAllergen Is Nothing) Then
                    mAllergen = New Allergen(Session)
                End If
                Return mAllergen
            End Get
        End Property

        Private ReadOnly Property Synonym As Synonym
            Get
                If (mSynonym Is Nothing) Then
                    mSynonym = New Synonym(Session)
                End If
                Return mSynonym
            End Get
        End Property

        Private ReadOnly Property [Group] As Group
            Get
                If (mGroup Is Nothing) Then
                    mGroup = New Group(Session)
                End If
                Return mGroup
            End Get
        End Property

        Private ReadOnly Property [Function] As [Function]
            Get
                If (mFunction Is Nothing) Then
                    mFunction = New [Function](Session)
                End If
                Return mFunction
            End Get
        End Property

        Private ReadOnly Property Attributes As ComponentAttributes
            Get
                If (mAttributes Is Nothing) Then
                    mAttributes = New ComponentAttributes(Session)
                End If
                Return mAttributes
            End Get
        End Property

        Private ReadOnly Property DynamicQueryHelper As BusinessLayer.EF.Common.DynamicQueryHelper
            Get
                If (mDynamicQuery Is Nothing) Then
                    mDynamicQuery = New BusinessLayer.EF.Common.DynamicQueryHelper(Session)
                End If
                Return mDynamicQuery
            End Get
        End Property

        Private ReadOnly Property ComponentAllergens As ComponentAllergens
            Get
                If (mComponentAllergens Is Nothing) Then
                    mComponentAllergens = New ComponentAllergens(Session)
                End If
                Return mComponentAllergens
            End Get
        End Property

#End Region

#Region " Public Functions "

        ''' <summary>
        ''' Returns a projection over every component row without running it, so callers can still
        ''' add filters, sorting or paging before the query reaches the database.
        ''' </summary>
        Public Function GetHeaders() As IQueryable(Of ComponentHeaderDTO) Implements IComponent.GetHeaders

            Return Session.Context.RndvComp.Select(BusinessLayer.EF.Common.CustomMapper.RndvComp_HeaderDto).AsQueryable()

        End Function

        ''' <summary>
        ''' Applies the task filters, ordering, skip and take through the shared dynamic query
        ''' helper, using the same header projection as the parameterless overload. The total count
        ''' is only computed when aIncludeCount is True.
        ''' </summary>
        Public Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO),
                                   aOrderBy As String, aSkip As Integer, aTake As Integer,
                                   Optional aIncludeCount As Boolean = False) As ODataWrapper(Of ComponentHeaderDTO) Implements IComponent.GetHeaders


            Return DynamicQueryHelper.GetHeaders(Of Model.EF.RndvComp, ComponentHeaderDTO)(aTaskFilters _
                    , BusinessLayer.EF.Common.CustomMapper.RndvComp_HeaderDto, aOrderBy, aSkip, aTake,
                    aIncludeCount:=aIncludeCount)
        End Function

        ''' <summary>
        ''' Saves an edited component given both its new and its previously loaded state. A DTO with
        ''' version 1 and ID 0 is treated as new. For an existing row that is not modifiable, only
        ''' translation changes are accepted. Otherwise the main row is written if anything differs,
        ''' then the child lists and finally the translations.
        ''' </summary>
        Public Sub UpdateComponent(ByVal aNewComponent As ComponentFullDTO, ByVal aOldComponent As ComponentFullDTO) Implements IComponent.UpdateComponent
            Dim lOldComponent = aOldComponent
            Dim lNeedToAddNewEntityEF As Boolean = False
            ' One comparer configured for ComponentFullDTO is reused, both for the
            ' translation-only check and for the whole-object check below.
            Dim lObjComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ComponentFullDTO))

            ' Version 1 with ID 0 is the shape CreateComponent produces. The generated ID is
            ' written into the caller's DTO, so the caller sees it after the call, and the flag
            ' later makes the old child lists count as empty.
            If (aNewComponent.ObjectVersion = 1) AndAlso (aNewComponent.ID = 0) Then
                aNewComponent.ID = SequenceGenerator.GetSequence(Of Model.EF.RndvComp)()
                lNeedToAddNewEntityEF = True
            End If

            'Find in diagrams entity will be modified
            If Not lNeedToAddNewEntityEF Then
                ' The stored row is found by the old DTO's ID and version, not the new one's.
                ' SingleOrDefault throws if more than one row matches the pair.
                Dim lRndvComp = Session.Context.RndvComp.Where(Function(lComp) lComp.CP = lOldComponent.ID _
                                                                     AndAlso lComp.VERSION = lOldComponent.ObjectVersion).SingleOrDefault()

                'Check allow modify
                If Not lRndvComp Is Nothing AndAlso lRndvComp.ALLOW_MODIFY <> AllowModify.Yes Then
                    ' For a locked version, a difference in translations alone is saved and the
                    ' method returns early, skipping the main row and child lists. No translation
                    ' difference means the edit touched read-only data, so it is rejected.
                    Dim lResult As ComparisonResult = lObjComparer.Compare(aNewComponent.Translations, lOldComponent.Translations)
                    If lResult.Differences.Any Then
                        MultiLanguage.UpdateTranslations(aNewComponent)
                        Return
                    Else
                        Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                    End If
                End If
            End If


            ' When the ID was just generated, an old DTO still holding ID 0 differs from the new
            ' one, so the row gets inserted. Child lists and translations are processed even when
            ' nothing differs here, because each Update method below does its own comparison.
            Dim lCompareResult As ComparisonResult = lObjComparer.Compare(aNewComponent, lOldComponent)
            If (lCompareResult.Differences.Any) Then
                UpdateOrAddComponentRecord(aNewComponent, lOldComponent)
            End If
            ' Must run after the main row is written, because the attribute update at its end
            ' looks the component entity up by the new ID and version.
            Me.UpdateRelatedProperties(aNewComponent, lOldComponent, lNeedToAddNewEntityEF)

            'Update localizable properties
            MultiLanguage.UpdateTranslations(aNewComponent)
        End Sub

        ''' <summary>
        ''' Builds an unsaved default DTO with ID 0 and version 1, which is the shape
        ''' UpdateComponent recognises as new. The component object definition supplies the default
        ''' lifecycle. The lifecycle transition from status 1000002 gives the starting status, whose
        ''' flags set ACTIVE and ALLOW_MODIFY. The active lifecycle row gives the lifecycle version
        ''' and description. Each lookup must find a row, or the later member access throws.
        ''' </summary>
        Public Function CreateComponent() As ComponentFullDTO Implements IComponent.CreateComponent

            Dim lComponentDefDTO As New ComponentFullDTO
            Dim lCompDef As New Model.EF.RndvComp()

            Dim lDef = Session.Context.RndvObjects.Where(Function(lDef1) lDef1.OBJECT = CType(ObjectType.Component, Integer)) _
                .Select(Function(lDef2) lDef2).FirstOrDefault()

            Dim lLcTr = Session.Context.RndvLcTr.Where(Function(lSs) lSs.LC = lDef.DEF_LC AndAlso lSs.SS_FROM = 1000002) _
                .Select(Function(lSs) lSs).FirstOrDefault()

            Dim lSSFlags = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = lLcTr.SS_TO) _
                .Select(Function(lFlags) lFlags).FirstOrDefault()

            Dim lLifeCycle = Session.Context.RndvLc.Where(Function(lLifeCycle1) lLifeCycle1.LC = lDef.DEF_LC And lLifeCycle1.ACTIVE = NullableBool.Yes) _
                .Select(Function(lLifeCycle2) lLifeCycle2).FirstOrDefault()

            ' The entity is only a carrier for the mapper; it is never added to the context.
            lCompDef.CP = 0
            lCompDef.VERSION = 1
            lCompDef.ACTIVE = lSSFlags.ACTIVE
            lCompDef.ALLOW_MODIFY = lSSFlags.ALLOW_MODIFY
            lCompDef.SS = lLcTr.SS_TO
            lCompDef.LC = lDef.DEF_LC
            lCompDef.LC_VERSION = lLifeCycle.VERSION
            lCompDef.LOG_HS = lDef.LOG_HS
            lCompDef.DECLARED = True

            ComponentMapper.Map(lCompDef, lComponentDefDTO)
            lComponentDefDTO.LifeCycleDescription = lLifeCycle.DESCRIPTION
            Return lComponentDefDTO

        End Function

        ''' <summary>
        ''' Loads one exact version and returns Nothing when no row matches. Each child collection
        ''' is fetched with its own queries, so a call costs several round trips.
        ''' </summary>
        Public Function GetFull(ByVal id As Decimal, ByVal version As Decimal) As ComponentFullDTO Implements IComponent.GetFull

            Dim lComponent As Model.EF.RndvComp = Session.Context.RndvComp.FindFast(Session.Context, id, version)

            If Not lComponent Is Nothing Then
                Dim lComponentDTO As New ComponentFullDTO()
                ComponentMapper.Map(lComponent, lComponentDTO)

                'Populate localizable properties
                lComponentDTO.Translations = Me.MultiLanguage.GetTranslations(lComponentDTO)
                lComponentDTO.LocalizableProperties = Me.MultiLanguage.GetProperties(lComponentDTO)

                'Allergens
                lComponentDTO.Allergens = New List(Of AllergenDTO)
                ' Allergens is left as an empty list; only the component's own allergen links go
                ' into DirectAllergens here. LoadDetails is where additional allergens are filled
                ' in.
                lComponentDTO.DirectAllergens = GetAllergens(id, version)

                'Synonyms
                lComponentDTO.Synonyms = GetSynonyms(id, version)

                ' Groups
                lComponentDTO.Groups = GetGroups(id, version)

                'Functions
                lComponentDTO.Functions = GetFunctions(id, version)

                'Attributes
                lComponentDTO.Attributes = Attributes.GetFull(lComponentDTO.ID, lComponentDTO.ObjectVersion)

                ' Runs last, because it reads the source and reconstitution IDs and versions that
                ' the mapper has already copied into the DTO.
                PopulateReconstitutionData(lComponentDTO)
                Return lComponentDTO
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Fills a formulation's component details only when the DTO, its ID and its Version are
        ''' all present; otherwise it does nothing. The RndvSpIiComp row is matched by CP alone,
        ''' taking the first one, to obtain the UNIQUE_ID that additional allergens are keyed by. If
        ''' no row exists, reading UNIQUE_ID throws.
        ''' </summary>
        Public Sub LoadDetails(aComponentDetails As BusinessLayer.Interfaces.FWB.Model.FormulationComponentDetailsDTO) Implements IComponent.LoadDetails
            If aComponentDetails IsNot Nothing AndAlso aComponentDetails.ID IsNot Nothing AndAlso aComponentDetails.Version IsNot Nothing Then
                Dim lComponent = Session.Context.RndvSpIiComp.Where(Function(lCp) lCp.CP = aComponentDetails.ID).Select(Function(lCp) lCp).FirstOrDefault()
                aComponentDetails.Allergens = ComponentAllergens.GetAdditionalAllergens(lComponent.UNIQUE_ID)
                aComponentDetails.DirectAllergens = GetAllergens(aComponentDetails.ID, aComponentDetails.Version)
                aComponentDetails.Synonyms = GetSynonyms(aComponentDetails.ID, aComponentDetails.Version)
                aComponentDetails.Attributes = Attributes.GetHeaders(aComponentDetails.ID, aComponentDetails.Version, False)
            End If
        End Sub

        ''' <summary>
        ''' Finds the first active row for the ID and then reloads that version in full through
        ''' GetFull. Returns Nothing when no version is active.
        ''' </summary>
        Public Function GetActive(ByVal id As Decimal) As ComponentFullDTO Implements IComponent.GetActive
            Dim lActiveComponent As Model.EF.RndvComp = Session.Context.RndvComp.FirstOrDefault(Function(x) x.CP = id AndAlso x.ACTIVE = NullableBool.Yes)

            Return If(lActiveComponent IsNot Nothing, GetFull(id, lActiveComponent.VERSION), Nothing)

        End Function

        ''' <summary>
        ''' Returns every row whose short description matches exactly, across all IDs and versions,
        ''' loaded like GetFull except that attributes come back as headers. Returns an empty list
        ''' when nothing matches.
        ''' </summary>
        Public Function GetComponentFullDto(ByVal shortDescription As String) As List(Of ComponentFullDTO) Implements IComponent.GetComponentFullDto

            Dim lComponents = Session.Context.RndvComp.Where(Function(x) x.SHORT_DESC = shortDescription).ToList()
            Dim lResult As New List(Of ComponentFullDTO)
            If lComponents.Any Then
                For Each lItem In lComponents
                    Dim lComponentDTO As New ComponentFullDTO()
                    ComponentMapper.Map(lItem, lComponentDTO)

                    'Populate localizable properties
                    lComponentDTO.Translations = Me.MultiLanguage.GetTranslations(lComponentDTO)
                    lComponentDTO.LocalizableProperties = Me.MultiLanguage.GetProperties(lComponentDTO)

                    'Allergens
                    lComponentDTO.Allergens = New List(Of AllergenDTO)
                    lComponentDTO.DirectAllergens = GetAllergens(lItem.CP, lItem.VERSION)

                    'Synonyms
                    lComponentDTO.Synonyms = GetSynonyms(lItem.CP, lItem.VERSION)

                    ' Groups
                    lComponentDTO.Groups = GetGroups(lItem.CP, lItem.VERSION)

                    'Functions
                    lComponentDTO.Functions = GetFunctions(lItem.CP, lItem.VERSION)

                    'Attributes
                    lComponentDTO.Attributes = Attributes.GetHeaders(lComponentDTO.ID, lComponentDTO.ObjectVersion, False)

                    PopulateReconstitutionData(lComponentDTO)

                    lResult.Add(lComponentDTO)
                Next

            End If
            Return lResult
        End Function

        ''' <summary>
        ''' Copies an existing version into a new version of the same component. The copy has
        ''' cleared effective dates and the next version number from VersionValidator. Its child
        ''' links are inserted against empty old lists, so every link becomes a new row under the
        ''' new version. The source version must load, or a translated exception is thrown.
        ''' </summary>
        Public Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As ComponentFullDTO Implements IComponent.CreateNewVersion
            Dim lObj = GetFull(aId, aVersion)

            If lObj Is Nothing Then
                Throw New Exception(GetTranslatedException("GetComponentFailed"))
            End If
            ' The source version is kept so that InsertComponent can record it as the base version
            ' in the audit description.
            Dim lOldVersion As Decimal? = lObj.ObjectVersion
            lObj.EffectiveFrom = Nothing
            lObj.EffectiveTill = Nothing
            ' Any result below 2 is treated as a failure, because a copy must follow at least
            ' version 1.
            lObj.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of Model.EF.RndvComp)(aId)

            If lObj.ObjectVersion < 2 Then
                'oops, something went wrong.
                Throw New Exception(GetTranslatedException("GetMaxVersionComponentFailed"))
            End If
            InsertComponent(lObj, lOldVersion)

            UpdateAllergens(lObj.DirectAllergens.ToList(), New List(Of AllergenDTO)(), lObj.ID, lObj.ObjectVersion)
            UpdateSynonyms(lObj.Synonyms.ToList(), New List(Of SynonymFullDTO)(), lObj.ID, lObj.ObjectVersion)
            UpdateGroups(lObj.Groups.ToList(), New List(Of ComponentGroupDTO)(), lObj.ID, lObj.ObjectVersion)
            UpdateFunctions(lObj.Functions.ToList(), New List(Of ComponentFunctionDTO)(), lObj.ID, lObj.ObjectVersion)

            ' Attributes are attached to the entity just inserted, found again by the new ID and
            ' version.
            Dim lEntDef As Model.EF.RndvComp = Session.Context.RndvComp.FindFast(Session.Context, lObj.ID, lObj.ObjectVersion)
            Attributes.Update(lObj.Attributes.ToList(), New List(Of AttributeDTO)(), lEntDef)
            ' For example, copying version 3 into version 4 skips this step, while copying version
            ' 3 into version 6 (a gap above 1) copies version 3's translation rows to version 6
            ' explicitly.
            If lObj.ObjectVersion - aVersion > 1 Then
                'No optimization for batch creation - OUTER JOIN is applied to a huge tables SPEC_LANG, SYN_LANG itd        
                AddTranslationsToStandardProperties(aId, aVersion, lObj.ObjectVersion)
            End If
            Return lObj
        End Function

        ''' <summary>
        ''' Returns the one version of the component that is both modifiable and inactive, mapped
        ''' without child data, or Nothing. aId must have a value, and SingleOrDefault throws if
        ''' more than one version matches.
        ''' </summary>
        Public Function GetEditableVersion(ByVal aId As Decimal?) As ComponentFullDTO Implements IComponent.GetEditableVersion

            Dim lEditableComponent As Model.EF.RndvComp = Session.Context.RndvComp.SingleOrDefault(Function(x) x.CP = aId.Value AndAlso x.ALLOW_MODIFY = AllowModify.Yes AndAlso x.ACTIVE = NullableBool.False)

            If lEditableComponent IsNot Nothing Then
                Dim lResult As New ComponentFullDTO()
                ComponentMapper.Map(lEditableComponent, lResult)
                Return lResult
            End If
            Return Nothing

        End Function

#End Region

#Region " Private Function "

        ''' <summary>
        ''' Duplicates every language row of the parent version under the current version, keeping
        ''' language, short description and description. The new rows are only added to the context.
        ''' </summary>
        Private Sub AddTranslationsToStandardProperties(aParentID As Decimal?, aParentVersion As Decimal?, aCurrentVersion As Decimal?)
            For Each lTr In Session.Context.RndvCompLang.Where(Function(x) x.CP = aParentID.Value AndAlso x.VERSION = aParentVersion.Value)
                Dim lNew As New Model.EF.RndvCompLang With {.CP = lTr.CP, .VERSION = aCurrentVersion.Value, .LANG_ID = lTr.LANG_ID, .SHORT_DESC = lTr.SHORT_DESC, .DESCRIPTION = lTr.DESCRIPTION}
                Session.Context.RndvCompLang.Add(lNew)
            Next

        End Sub

        ''' <summary>
        ''' Updates the stored row when one already exists for the new ID and version; otherwise it
        ''' inserts. An old DTO with ID 0 and version 1 marks a brand-new component, which is
        ''' audited as created. Any other old DTO is passed along so the insert is audited as an
        ''' update against that previous state.
        ''' </summary>
        Private Sub UpdateOrAddComponentRecord(ByVal aNewComponent As ComponentFullDTO, ByVal aOldComponent As ComponentFullDTO)
            'Find in diagrams entity will be updated or added
            Dim lRndvComp = Session.Context.RndvComp.FindFast(Session.Context, aNewComponent.ID, aNewComponent.ObjectVersion)

            If lRndvComp Is Nothing Then
                If (aOldComponent.ID = 0 AndAlso aOldComponent.ObjectVersion = 1) Then
                    InsertComponent(aNewComponent, Nothing, Nothing)
                Else
                    InsertComponent(aNewComponent, Nothing, aOldComponent)
                End If
            Else
                UpdateComponent(aNewComponent, lRndvComp)
            End If
        End Sub

        ''' <summary>
        ''' Maps the DTO to a fresh entity and then overrides its status, flags and lifecycle
        ''' version, so those values in the DTO are ignored. When a base version is given, the
        ''' copied-version audit description is set first. WHAT is then still set to
        ''' ComponentCreated when no old DTO is passed, which is the case on the CreateNewVersion
        ''' path.
        ''' </summary>
        Private Sub InsertComponent(aNewComponentDTO As ComponentFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldComponentDTO As ComponentFullDTO = Nothing)
            Dim lNewComponent As New Model.EF.RndvComp()
            Dim lOldComponent As Model.EF.RndvComp = New Model.EF.RndvComp()

            ComponentAssembler.Map(aNewComponentDTO, lNewComponent)
            ' The short description is compared case-insensitively against other component numbers
            ' only. For example, versions 1 and 2 of the same CP may share a description, but a
            ' different CP using the same text is rejected.
            Dim lExistingComponent = Session.Context.RndvComp.
                Where(Function(lComp) lComp.SHORT_DESC.ToLower() = lNewComponent.SHORT_DESC.ToLower() AndAlso lComp.CP <> lNewComponent.CP).
                Select(Function(lComp) lComp)
            If lExistingComponent.Any Then
                Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
            End If

            ' Single throws unless exactly one status row 1000003 exists; that status's flags
            ' become the new row's ALLOW_MODIFY and ACTIVE.
            Dim lComponentSS = Session.Context.RndvSs.Where(Function(lSs) lSs.SS = 1000003).Select(Function(lSs) lSs).Single()
            lNewComponent.ALLOW_MODIFY = lComponentSS.ALLOW_MODIFY
            lNewComponent.ACTIVE = lComponentSS.ACTIVE
            lNewComponent.LOG_HS = NullableBool.Yes
            ' A component without a lifecycle falls back to lifecycle 1000002. LC_VERSION is then
            ' taken from whichever version of that lifecycle is active.
            lNewComponent.LC = If(lNewComponent.LC, 1000002D)
            Dim lNewLcVersion = VersionValidator.GetActiveVersion(Of Model.EF.RndvLc)(lNewComponent.LC, -1)
            lNewComponent.LC_VERSION = lNewLcVersion
            lNewComponent.SS = 1000003D
            If aBaseEntityVersion IsNot Nothing Then
                Dim lContext As New Dictionary(Of String, Object) From {
                    {WhatDescriptionProperties.BaseEntityVersion.GetDescription(), aBaseEntityVersion}
                }
                lNewComponent.SetAuditWhatDescription(What.ComponentCreatedVersionCopied.GetDescription(), Session, Nothing, lContext)
            End If
            'To remove coupling with history we can use simple if just to check if this property == "copy" and send it to the audit function
            If aOldComponentDTO Is Nothing Then
                lNewComponent.WHAT = What.ComponentCreated.ToString()
            Else
                lNewComponent.WHAT = What.ComponentUpdated.ToString()
                ComponentAssembler.Map(aOldComponentDTO, lOldComponent)
                lNewComponent.SetAuditWhatDescription(lNewComponent.WHAT, Session, lOldComponent, Nothing)
            End If
            Session.Context.RndvComp.AddFast(Session.Context, lNewComponent)

        End Sub

        ''' <summary>
        ''' Overwrites the tracked entity in place from the DTO. Unlike InsertComponent, it only
        ''' sets WHAT and writes no audit description.
        ''' </summary>
        Private Sub UpdateComponent(aNewComponent As ComponentFullDTO, aRndvComp As Model.EF.RndvComp)

            ComponentAssembler.Map(aNewComponent, aRndvComp)

            aRndvComp.WHAT = What.ComponentChanged.ToString()
        End Sub

        ''' <summary>
        ''' Runs the save only when the lists differ, so an unchanged allergen list touches no rows.
        ''' </summary>
        Private Sub UpdateAllergens(aNewAllergens As List(Of AllergenDTO), aOldAllergens As List(Of AllergenDTO), aParentId As Decimal?, aParentVersion As Decimal?)
            Dim lObjComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer()
            Dim lResult As ComparisonResult = lObjComparer.Compare(aNewAllergens, aOldAllergens)
            If lResult.Differences.Any Then
                Save(aNewAllergens, aOldAllergens, aParentId, aParentVersion)
            End If
        End Sub

        ''' <summary>
        ''' Reconciles allergen links for one component version. Each new item removes its ID match
        ''' from the old list, and gets a link row added if none is stored. Whatever is left in the
        ''' old list is deleted. For example, old {A,B} and new {B,C} adds C and deletes A, while
        ''' B's existing row stays. Callers pass freshly built lists, so the removals change no DTO.
        ''' </summary>
        Private Sub Save(aNewAllergens As List(Of AllergenDTO), aOldAllergens As List(Of AllergenDTO), aParentId As Decimal?, aParentVersion As Decimal?)

            For Each lAllergen In aNewAllergens
                Dim lOldAllergen = aOldAllergens.FirstOrDefault(Function(aX) aX.ID.Value = lAllergen.ID.Value)
                Dim lRndvCompAl = Session.Context.RndvCompAl.FindFast(Session.Context, aParentId, aParentVersion, lAllergen.ID)
                'Find element which will stay - to not loose it while find excessive elements
                If lOldAllergen IsNot Nothing Then
                    aOldAllergens.Remove(lOldAllergen)
                End If

                ' An item already linked in storage is left as is, even when it was missing from
                ' the old list.
                If lRndvCompAl Is Nothing Then
                    Dim lNewAl As New Model.EF.RndvCompAl()
                    lNewAl.AL = lAllergen.ID
                    lNewAl.CP = aParentId
                    lNewAl.VERSION = aParentVersion
                    lNewAl.WHAT = What.ComponentAllergenAdded.GetDescription()

                    Dim lRndvCompAlAudit As Model.EF.RndvCompAl = lNewAl
                    Dim lContext As New Dictionary(Of String, Object) From {
                        {"AL_SHORT_DESC", lAllergen.ShortDescription}
                    }

                    lRndvCompAlAudit.SetAuditWhatDescription(lRndvCompAlAudit.WHAT, Session, Nothing, lContext)
                    Session.Context.RndvCompAl.Add(lRndvCompAlAudit)
                End If

            Next

            ' Each old item left over must still have a stored link row; it is audited with its
            ' short description before being removed.
            For Each lOldAllergen In aOldAllergens
                Dim lRndvCompAl = Session.Context.RndvCompAl.FindFast(Session.Context, aParentId, aParentVersion, lOldAllergen.ID)
                lRndvCompAl.WHAT = What.ComponentAllergenDeleted.GetDescription()

                Dim lContext As New Dictionary(Of String, Object) From {
                       {"AL_SHORT_DESC", lOldAllergen.ShortDescription}
                }
                lRndvCompAl.SetAuditWhatDescription(lRndvCompAl.WHAT, Session, Nothing, lContext)
                Session.Context.RndvCompAl.Remove(lRndvCompAl)
            Next

        End Sub

        ''' <summary>
        ''' Runs the synonym save only when the two lists differ.
        ''' </summary>
        Private Sub UpdateSynonyms(aNewSynonyms As List(Of SynonymFullDTO), aOldSynonyms As List(Of SynonymFullDTO), aParentId As Decimal?, aParentVersion As Decimal?)

            Dim lObjComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer()
            Dim lResult As ComparisonResult = lObjComparer.Compare(aNewSynonyms, aOldSynonyms)
            If lResult.Differences.Any Then
                Save(aNewSynonyms, aOldSynonyms, aParentId, aParentVersion)
            End If

        End Sub

        ''' <summary>
        ''' Uses the same reconciliation as the allergen Save, applied to synonym links (SY):
        ''' matched old items are dropped from the old list, missing links are added with an audit
        ''' description, and leftover old items are deleted.
        ''' </summary>
        Private Sub Save(aNewSynonyms As List(Of SynonymFullDTO), aOldSynonyms As List(Of SynonymFullDTO), aParentId As Decimal?, aParentVersion As Decimal?)

            For Each lSynonym In aNewSynonyms
                Dim lOldSynonym = aOldSynonyms.FirstOrDefault(Function(aX) aX.ID.Value = lSynonym.ID.Value)
                Dim lRndvCompSyn = Session.Context.RndvCompSyn.FindFast(Session.Context, aParentId, aParentVersion, lSynonym.ID)
                'Find element which will stay - to not loose it while find excessive elements
                If lOldSynonym IsNot Nothing Then
                    aOldSynonyms.Remove(lOldSynonym)
                End If

                If lRndvCompSyn Is Nothing Then
                    Dim lNewSyn As New Model.EF.RndvCompSyn()
                    lNewSyn.SY = lSynonym.ID
                    lNewSyn.CP = aParentId
                    lNewSyn.VERSION = aParentVersion
                    lNewSyn.WHAT = What.ComponentSynonymAdded.GetDescription()

                    Dim lRndvCompSynAudit As Model.EF.RndvCompSyn = lNewSyn
                    Dim lContext As New Dictionary(Of String, Object) From {
                        {"SYN_SHORT_DESC", lSynonym.ShortDescription}
                    }
                    lRndvCompSynAudit.SetAuditWhatDescription(lRndvCompSynAudit.WHAT, Session, Nothing, lContext)
                    Session.Context.RndvCompSyn.Add(lRndvCompSynAudit)
                End If

            Next

            ' Synonyms left here were in the old list but not the new one, and are deleted after
            ' their audit description is set.
            For Each lOldSyn In aOldSynonyms
                Dim lRndvCompSyn = Session.Context.RndvCompSyn.FindFast(Session.Context, aParentId, aParentVersion, lOldSyn.ID)
                lRndvCompSyn.WHAT = What.ComponentSynonymDeleted.GetDescription()

                Dim lContext As New Dictionary(Of String, Object) From {
                       {"SYN_SHORT_DESC", lOldSyn.ShortDescription}
                }
                lRndvCompSyn.SetAuditWhatDescription(lRndvCompSyn.WHAT, Session, Nothing, lContext)
                Session.Context.RndvCompSyn.Remove(lRndvCompSyn)
            Next

        End Sub

        ''' <summary>
        ''' Runs the group save only when the two lists differ.
        ''' </summary>
        Private Sub UpdateGroups(aNewGroups As List(Of ComponentGroupDTO), aOldGroups As List(Of ComponentGroupDTO), aParentId As Decimal?, aParentVersion As Decimal?)

            Dim lObjComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer()
            Dim lResult As ComparisonResult = lObjComparer.Compare(aNewGroups, aOldGroups)
            If lResult.Differences.Any Then
                Save(aNewGroups, aOldGroups, aParentId, aParentVersion)
            End If

        End Sub

        ''' <summary>
        ''' Uses the same reconciliation as the allergen Save, applied to group links (GR).
        ''' </summary>
        Private Sub Save(aNewGroups As List(Of ComponentGroupDTO), aOldGroups As List(Of ComponentGroupDTO), aParentId As Decimal?, aParentVersion As Decimal?)

            For Each lGroup In aNewGroups
                Dim lOldGroup = aOldGroups.FirstOrDefault(Function(aX) aX.ID.Value = lGroup.ID.Value)
                Dim lRndvCompGr = Session.Context.RndvCompGr.FindFast(Session.Context, aParentId, aParentVersion, lGroup.ID)
                'Find element which will stay - to not loose it while find excessive elements
                If lOldGroup IsNot Nothing Then
                    aOldGroups.Remove(lOldGroup)
                End If

                If lRndvCompGr Is Nothing Then
                    Dim lNewGroup As New Model.EF.RndvCompGr()
                    lNewGroup.GR = lGroup.ID
                    lNewGroup.CP = aParentId
                    lNewGroup.VERSION = aParentVersion
                    lNewGroup.WHAT = What.ComponentGroupAdded.GetDescription()

                    Dim lRndvGroupAudit As Model.EF.RndvCompGr = lNewGroup
                    Dim lContext As New Dictionary(Of String, Object) From {
                        {"GR_SHORT_DESC", lGroup.ShortDescription}
                    }

                    lRndvGroupAudit.SetAuditWhatDescription(lRndvGroupAudit.WHAT, Session, Nothing, lContext)
                    Session.Context.RndvCompGr.Add(lRndvGroupAudit)
                End If

            Next

            ' Groups left here appeared only in the old list and are audited and then removed.
            For Each lGroup In aOldGroups
                Dim lRndvGroup = Session.Context.RndvCompGr.FindFast(Session.Context, aParentId, aParentVersion, lGroup.ID)
                lRndvGroup.WHAT = What.ComponentGroupDeleted.GetDescription()

                Dim lContext As New Dictionary(Of String, Object) From {
                       {"GR_SHORT_DESC", lGroup.ShortDescription}
                }
                lRndvGroup.SetAuditWhatDescription(lRndvGroup.WHAT, Session, Nothing, lContext)
                Session.Context.RndvCompGr.Remove(lRndvGroup)
            Next

        End Sub

        ''' <summary>
        ''' Runs the function save only when the two lists differ.
        ''' </summary>
        Private Sub UpdateFunctions(aNewFunctions As List(Of ComponentFunctionDTO), aOldFunctions As List(Of ComponentFunctionDTO), aParentId As Decimal?, aParentVersion As Decimal?)

            Dim lObjComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer()
            Dim lResult As ComparisonResult = lObjComparer.Compare(aNewFunctions, aOldFunctions)
            If lResult.Differences.Any Then
                Save(aNewFunctions, aOldFunctions, aParentId, aParentVersion)
            End If

        End Sub

        ''' <summary>
        ''' Uses the same reconciliation as the allergen Save, applied to function links (FN).
        ''' </summary>
        Private Sub Save(aNewFunctions As List(Of ComponentFunctionDTO), aOldFunctions As List(Of ComponentFunctionDTO), aParentId As Decimal?, aParentVersion As Decimal?)

            For Each lFunction In aNewFunctions
                Dim lOldFunction = aOldFunctions.FirstOrDefault(Function(aX) aX.ID.Value = lFunction.ID.Value)
                Dim lRndvCompFn = Session.Context.RndvCompFn.FindFast(Session.Context, aParentId, aParentVersion, lFunction.ID)
                'Find element which will stay - to not loose it while find excessive elements
                If lOldFunction IsNot Nothing Then
                    aOldFunctions.Remove(lOldFunction)
                End If

                If lRndvCompFn Is Nothing Then
                    Dim lNewFn As New Model.EF.RndvCompFn()
                    lNewFn.FN = lFunction.ID
                    lNewFn.CP = aParentId
                    lNewFn.VERSION = aParentVersion
                    lNewFn.WHAT = What.ComponentFunctionAdded.GetDescription()

                    Dim lRndvCompFnAudit As Model.EF.RndvCompFn = lNewFn
                    Dim lContext As New Dictionary(Of String, Object) From {
                        {"FN_SHORT_DESC", lFunction.ShortDescription}
                    }

                    lRndvCompFnAudit.SetAuditWhatDescription(lRndvCompFnAudit.WHAT, Session, Nothing, lContext)
                    Session.Context.RndvCompFn.Add(lRndvCompFnAudit)
                End If

            Next

            ' Functions left here appeared only in the old list and are audited and then removed.
            For Each lFunction In aOldFunctions
                Dim lRndvCompFn = Session.Context.RndvCompFn.FindFast(Session.Context, aParentId, aParentVersion, lFunction.ID)
                lRndvCompFn.WHAT = What.ComponentFunctionDeleted.GetDescription()

                Dim lContext As New Dictionary(Of String, Object) From {
                       {"FN_SHORT_DESC", lFunction.ShortDescription}
                }
                lRndvCompFn.SetAuditWhatDescription(lRndvCompFn.WHAT, Session, Nothing, lContext)
                Session.Context.RndvCompFn.Remove(lRndvCompFn)
            Next

        End Sub

        ''' <summary>
        ''' Loads each allergen linked to the version through the Allergen helper, one call per link
        ''' row, and sorts the results by short description. Unlike the other getters, it neither
        ''' removes duplicate IDs nor skips empty results.
        ''' </summary>
        Private Function GetAllergens(aParentId As Decimal, aParentVersion As Decimal) As List(Of AllergenDTO)

            Dim lAllergensEF = Session.Context.RndvCompAl.Where(Function(x) x.CP = aParentId AndAlso x.VERSION = aParentVersion).ToList()
            Dim lResults As New List(Of AllergenDTO)
            For Each lAllergen In lAllergensEF
                Dim lAllergenDTO = Allergen.GetFull(lAllergen.AL)
                lResults.Add(lAllergenDTO)
            Next
            Return lResults.OrderBy(Function(x) x.ShortDescription).ToList()

        End Function

        ''' <summary>
        ''' Takes the distinct synonym IDs for the version, drops any ID the Synonym helper returns
        ''' Nothing for, and sorts the rest by short description.
        ''' </summary>
        Private Function GetSynonyms(aParentId As Decimal, aParentVersion As Decimal) As List(Of SynonymFullDTO)

            Dim lSynonymIds = Session.Context.RndvCompSyn.Where(Function(x) x.CP = aParentId AndAlso x.VERSION = aParentVersion).Select(Function(syn) syn.SY).Distinct.ToList()
            Dim lResults As New List(Of SynonymFullDTO)
            For Each lSynonymId In lSynonymIds
                Dim lSynonymDTO = Synonym.GetFull(lSynonymId)
                If lSynonymDTO IsNot Nothing Then
                    lResults.Add(lSynonymDTO)
                End If
            Next
            Return lResults.OrderBy(Function(x) x.ShortDescription).ToList()

        End Function

        ''' <summary>
        ''' Takes the distinct group IDs for the version, skips groups that fail to load, and sorts
        ''' the rest by short description.
        ''' </summary>
        Private Function GetGroups(aParentId As Decimal, aParentVersion As Decimal) As List(Of ComponentGroupDTO)

            Dim lGroupIds = Session.Context.RndvCompGr.Where(Function(x) x.CP = aParentId AndAlso x.VERSION = aParentVersion).Select(Function(gr) gr.GR).Distinct.ToList()
            Dim lResults As New List(Of ComponentGroupDTO)
            For Each lGroupId In lGroupIds
                Dim lGroupDTO = [Group].GetFull(lGroupId)
                If lGroupDTO IsNot Nothing Then
                    lResults.Add(lGroupDTO)
                End If
            Next
            Return lResults.OrderBy(Function(x) x.ShortDescription).ToList()

        End Function

        ''' <summary>
        ''' Takes the distinct function IDs for the version, skips functions that fail to load, and
        ''' sorts the rest by short description.
        ''' </summary>
        Private Function GetFunctions(aParentId As Decimal, aParentVersion As Decimal) As List(Of ComponentFunctionDTO)

            Dim lFunctionIds = Session.Context.RndvCompFn.Where(Function(x) x.CP = aParentId AndAlso x.VERSION = aParentVersion).Select(Function(fn) fn.FN).Distinct.ToList()
            Dim lResults As New List(Of ComponentFunctionDTO)
            For Each lFunctionId In lFunctionIds
                Dim lFunctionDTO = [Function].GetFull(lFunctionId)
                If lFunctionDTO IsNot Nothing Then
                    lResults.Add(lFunctionDTO)
                End If
            Next
            Return lResults.OrderBy(Function(x) x.ShortDescription).ToList()

        End Function

        ''' <summary>
        ''' A missing list on either DTO counts as empty. When aCreateNewObj is True, the old lists
        ''' are ignored, so every new item is added as a link under the new ID and version.
        ''' </summary>
        Private Sub UpdateRelatedProperties(aNewComponent As ComponentFullDTO, aOldComponent As ComponentFullDTO, Optional aCreateNewObj As Boolean = False)

            'Edit active specification - we should fisrt update properties which can influence on codes to be correct       
            UpdateAllergens(If(aNewComponent.DirectAllergens Is Nothing, New List(Of AllergenDTO)(), aNewComponent.DirectAllergens.ToList()) _
            , If(aOldComponent.DirectAllergens Is Nothing OrElse aCreateNewObj, New List(Of AllergenDTO)(), aOldComponent.DirectAllergens.ToList()) _
            , aNewComponent.ID, aNewComponent.ObjectVersion)

            UpdateSynonyms(If(aNewComponent.Synonyms Is Nothing, New List(Of SynonymFullDTO)(), aNewComponent.Synonyms.ToList()) _
                , If(aOldComponent.Synonyms Is Nothing OrElse aCreateNewObj, New List(Of SynonymFullDTO)(), aOldComponent.Synonyms.ToList()) _
                , aNewComponent.ID, aNewComponent.ObjectVersion)

            UpdateGroups(If(aNewComponent.Groups Is Nothing, New List(Of ComponentGroupDTO)(), aNewComponent.Groups.ToList()) _
           , If(aOldComponent.Groups Is Nothing OrElse aCreateNewObj, New List(Of ComponentGroupDTO)(), aOldComponent.Groups.ToList()) _
           , aNewComponent.ID, aNewComponent.ObjectVersion)

            UpdateFunctions(If(aNewComponent.Functions Is Nothing, New List(Of ComponentFunctionDTO)(), aNewComponent.Functions.ToList()) _
          , If(aOldComponent.Functions Is Nothing OrElse aCreateNewObj, New List(Of ComponentFunctionDTO)(), aOldComponent.Functions.ToList()) _
          , aNewComponent.ID, aNewComponent.ObjectVersion)

            ' Attributes go last, because Attributes.Update needs the component entity. For a new
            ' component, that entity is the one InsertComponent has just added.
            Dim lEntDef As Model.EF.RndvComp = Session.Context.RndvComp.FindFast(Session.Context, aNewComponent.ID, aNewComponent.ObjectVersion)
            Attributes.Update(If(aNewComponent.Attributes Is Nothing, New List(Of AttributeDTO)(), aNewComponent.Attributes.ToList()) _
                              , If(aOldComponent.Attributes Is Nothing OrElse aCreateNewObj, New List(Of AttributeDTO)(), aOldComponent.Attributes.ToList()), lEntDef)


        End Sub

        ''' <summary>
        ''' Fills the short descriptions of the source and reconstitution components that the DTO
        ''' points to. Each is filled only when both its ID and version are set and a matching row
        ''' is found; otherwise the description is left unchanged.
        ''' </summary>
        Private Sub PopulateReconstitutionData(aComponent As ComponentFullDTO)
            'Populate reconstitution data
            If aComponent.SourceComponentID.HasValue AndAlso aComponent.SourceComponentVersion.HasValue Then
                Dim lReconstitutionComponent As Model.EF.RndvComp = Session.Context.RndvComp.FindFast(Session.Context,
                                                                                                      aComponent.SourceComponentID.Value, aComponent.SourceComponentVersion.Value)
                If Not lReconstitutionComponent Is Nothing Then
                    aComponent.SourceComponentShortDescription = lReconstitutionComponent.SHORT_DESC
                End If
            End If

            If aComponent.ReconstitutionComponentID.HasValue AndAlso aComponent.ReconstitutionComponentVersion.HasValue Then
                Dim lReconstitutionComponent As Model.EF.RndvComp = Session.Context.RndvComp.FindFast(Session.Context,
                                                                                                      aComponent.ReconstitutionComponentID.Value, aComponent.ReconstitutionComponentVersion.Value)
                If Not lReconstitutionComponent Is Nothing Then
                    aComponent.ReconstitutionComponentShortDescription = lReconstitutionComponent.SHORT_DESC
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
