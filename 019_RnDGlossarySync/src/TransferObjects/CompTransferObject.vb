' Copies one specification component (RndvComp) and its history from a source unit of work into a
' target one, building on the generic versioned transfer object. The base class first asks this
' class for two things: the components it references as its source and reconstitution component,
' and the attributes, allergens, synonyms, groups and functions linked to it. Each of these is
' wrapped in its own transfer object so the base flow can transfer it. When the target component
' is built, SetReferencedComponentIds reads the referenced transfer objects'
' NewTargetObjectToTransfer, so those objects must already hold a target entity.
' TransferAssociations then recreates the link rows against the new keys, and it throws unless
' GetAssociatedTransferObjects has run first.
Imports System.Globalization
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Glossary.Sync.Interfaces.TransferObjects
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Common

Namespace TransferObjects

    ''' <summary>
    ''' The generic arguments bind the base flow to RndvComp as the main entity and RndvCompHs as
    ''' its history row.
    ''' </summary>
    Public Class CompTransferObject : Inherits GenericTransferObjectWithversioning(Of RndvComp, RndvCompHs)

        ''' <summary>
        ''' Set only by GetAssociatedTransferObjects and checked by TransferAssociations, which uses
        ''' it to enforce that call order.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean

        #Region "Associated Objects Fields"
        ''' <summary>
        ''' Each list holds one transfer object per distinct associated definition. Each list is
        ''' filled by its matching GetAssociatedXxx method, and this class only appends to these
        ''' lists and never clears them.
        ''' </summary>
        Protected Overridable Property AssociatedAttributes As List(Of ITransferObject) = New List(Of ITransferObject)
        Protected Overridable Property AssociatedAllergens As List(Of ITransferObject) = New List(Of ITransferObject)
        Protected Overridable Property AssociatedSynonyms As List(Of ITransferObject) = New List(Of ITransferObject)
        Protected Overridable Property AssociatedGroups As List(Of ITransferObject) = New List(Of ITransferObject)
        Protected Overridable Property AssociatedFunctions As List(Of ITransferObject) = New List(Of ITransferObject)
        #End Region

        #Region "Referenced Data Fields"
        ''' <summary>
        ''' Stays Nothing unless the source row has both SOURCE_CP and SOURCE_VERSION and a matching
        ''' component exists in the source repository.
        ''' </summary>
        Protected Overridable Property ReferencedSourceComponent As ITransferObject
        Protected Overridable Property ReferencedReconstitutionComponent As ITransferObject
        ''' <summary>
        ''' Holds zero, one or two entries per GetReferencedData call: the source component first,
        ''' then the reconstitution component.
        ''' </summary>
        Protected Overridable Property ReferencedData As List(Of ITransferObject) = New List(Of ITransferObject)

        #End Region

        ''' <summary>
        ''' Chooses which target repositories the base class reads and writes for history rows and
        ''' for component rows.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository() As IRepository(Of RndvCompHs)
            Get
                Return TargetUnitOfWork.SpecificationComponentHistoryRepository
            End Get
        End Property

        Protected Overrides ReadOnly Property TargetObjectRepository() As IRepository(Of RndvComp)
            Get
                Return TargetUnitOfWork.SpecificationComponentRepository
            End Get
        End Property

        ''' <summary>
        ''' Builds the transfer object from a sync request DTO. All state setup is left to the base
        ''' constructor.
        ''' </summary>
        Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' Builds a DTO from the entity's SHORT_DESC and VERSION with type SpecificationComponent.
        ''' GetReferencedSourceComponent and GetReferencedReconstitutionComponent use this form to
        ''' wrap referenced components.
        ''' </summary>
        Public Sub New(aEntity As RndvComp, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.SpecificationComponent, .Version = aEntity.VERSION}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' Leaves every base dependency unset, so only members that need no unit of work can be
        ''' called on an instance made this way.
        ''' </summary>
        Public Sub New()
            'Needed for Unit Testing
        End Sub

        ''' <summary>
        ''' Sets only the scalar columns listed here. Navigation collections such as RndvCompAu are
        ''' not filled from the source, so the association rows are recreated separately in
        ''' TransferAssociations.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvComp
            Return New RndvComp With {
             .CP = ObjectFromSourceDB.CP,
             .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
             .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
             .VERSION = ObjectFromSourceDB.VERSION,
             .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
             .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
             .LOG_HS = ObjectFromSourceDB.LOG_HS,
             .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
             .ACTIVE = ObjectFromSourceDB.ACTIVE,
             .LC = ObjectFromSourceDB.LC,
             .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
             .SS = ObjectFromSourceDB.SS,
             .SOURCE_CP = ObjectFromSourceDB.SOURCE_CP,
             .SOURCE_VERSION = ObjectFromSourceDB.SOURCE_VERSION,
             .REC_CP = ObjectFromSourceDB.REC_CP,
             .REC_VERSION = ObjectFromSourceDB.REC_VERSION,
             .REC_FACTOR = ObjectFromSourceDB.REC_FACTOR,
             .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED
            }
        End Function

        ''' <summary>
        ''' Used when the target gets the new ID passed in. In both overloads the target's SOURCE_
        ''' and REC_ keys are then pointed at the referenced components' target copies.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvComp, aID As Decimal)
            aTargetEntity.CP = aID
            SetReferencedComponentIds(aTargetEntity)
        End Sub

        ''' <summary>
        ''' Used when the target keeps the source CP. The referenced component keys are rewritten
        ''' the same way as in the other overload.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvComp, aSourceEntity As RndvComp)
            aTargetEntity.CP = aSourceEntity.CP
            SetReferencedComponentIds(aTargetEntity)
        End Sub


        ''' <summary>
        ''' The history row takes the component's CP and VERSION, and WHAT is set to the description
        ''' of the ComponentTransferred enum value.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvComp, aTargetHistoryEntity As RndvCompHs)
            aTargetHistoryEntity.CP = aTargetEntity.CP
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.WHAT = RnD.Common.Enums.What.ComponentTransferred.GetDescription()
        End Sub

        ''' <summary>
        ''' Each kind is collected into its own list and then appended to the base
        ''' AssociatedTransferObjects in a fixed order: attributes, allergens, synonyms, groups,
        ''' functions. The typed lists are kept so TransferAssociations can cast each entry back to
        ''' its concrete type.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            GetAssociatedAttributes()
            GetAssociatedAllergens()
            GetAssociatedSynonyms()
            GetAssociatedGroups()
            GetAssociatedFunctions()
            AssociatedTransferObjects.AddRange(AssociatedAttributes)
            AssociatedTransferObjects.AddRange(AssociatedAllergens)
            AssociatedTransferObjects.AddRange(AssociatedSynonyms)
            AssociatedTransferObjects.AddRange(AssociatedGroups)
            AssociatedTransferObjects.AddRange(AssociatedFunctions)
            GetAssociationsInvoked = True
            Return AssociatedTransferObjects
        End Function

        ''' <summary>
        ''' Recreates the link rows between the new target component and the target copies of its
        ''' associated objects. It relies on those associated objects already having their
        ''' NewTargetObjectToTransfer set.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()
            ' Without this guard the typed lists would be empty and no link rows would be written,
            ' with no sign that anything was skipped.
            If Not GetAssociationsInvoked Then
                Logger.Instance.Error("Association transfer can not execute without getting associations.")
                Throw New SynchronizationException("Association transfer can not execute without getting associations.")
            End If
            ' Each loop casts to the concrete type. This holds because each list is filled with
            ' only that type in the matching GetAssociatedXxx method.
            For Each assocTO As AuTransferObject In AssociatedAttributes
                TransferCompAuAssociation(assocTO)
            Next
            For Each assocTO As AlTransferObject In AssociatedAllergens
                TransferCompAlAssociation(assocTO)
            Next
            For Each assocTO As SynTransferObject In AssociatedSynonyms
                TransferCompSynAssociation(assocTO)
            Next
            For Each assocTO As GrTransferObject In AssociatedGroups
                TransferCompGrAssociation(assocTO)
            Next
            For Each assocTO As FnTransferObject In AssociatedFunctions
                TransferCompFnAssociation(assocTO)
            Next
        End Sub

        ''' <summary>
        ''' Components have no related data, access rights or operational lifecycle to handle here,
        ''' so these overrides do nothing.
        ''' </summary>
        Protected Overrides Sub TransferRelatedData()
            ' Nothing to do
        End Sub

        Protected Overrides Sub GetAccessRights(aSourceEntity As RndvComp)
            ' Nothing to do
        End Sub

        ''' <summary>
        ''' Takes the target entity from another instance of this class. CType throws
        ''' InvalidCastException if the argument is any other type.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            NewTargetObjectToTransfer = CType(aTransferObject, CompTransferObject).NewTargetObjectToTransfer
        End Sub

        Protected Overrides Sub OperationalLifecycleExists()
            ' Nothing to do
        End Sub

        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvComp)
            ' Nothing to do
        End Sub

        ''' <summary>
        ''' Each call appends to ReferencedData without clearing it first.
        ''' </summary>
        Protected Overrides Function GetReferencedData() As List(Of ITransferObject)

            GetReferencedSourceComponent()
            GetReferencedReconstitutionComponent()

            If ReferencedSourceComponent IsNot Nothing Then ReferencedData.Add(ReferencedSourceComponent)
            If ReferencedReconstitutionComponent IsNot Nothing Then ReferencedData.Add(ReferencedReconstitutionComponent)

            Return ReferencedData
        End Function

        ''' <summary>
        ''' Only attribute transfer objects are given StatusModifierApi; the other four kinds are
        ''' built without it.
        ''' </summary>
        Private Sub GetAssociatedAttributes()
            Dim attributeEntities As HashSet(Of RndvAu) = GetSetOfAssociatedRndvAu()
            For Each associatedAttribute In attributeEntities
                AssociatedAttributes.Add(New AuTransferObject(associatedAttribute, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
            Next
        End Sub

        Private Sub GetAssociatedAllergens()
            Dim allergenEntities As HashSet(Of RndvAl) = GetSetOfAssociatedRndvAl()
            For Each associatedAllergen As RndvAl In allergenEntities
                AssociatedAllergens.Add(New AlTransferObject(associatedAllergen, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next
        End Sub

        Private Sub GetAssociatedSynonyms()
            Dim synonymEntities As HashSet(Of RndvSyn) = GetSetOfAssociatedRndvSyn()
            For Each associatedSynonym In synonymEntities
                AssociatedSynonyms.Add(New SynTransferObject(associatedSynonym, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next
        End Sub

        Private Sub GetAssociatedGroups()
            Dim groupEntities As HashSet(Of RndvGr) = GetSetOfAssociatedRndvGr()
            For Each associatedGroup As RndvGr In groupEntities
                AssociatedGroups.Add(New GrTransferObject(associatedGroup, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next
        End Sub

        Private Sub GetAssociatedFunctions()
            Dim functionEntities As HashSet(Of RndvFn) = GetSetOfAssociatedRndvFn()
            For Each associatedFunction In functionEntities
                AssociatedFunctions.Add(New FnTransferObject(associatedFunction, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' The comparer collapses association rows that point at the same attribute into one
        ''' element. That attribute gets one transfer object, and TransferCompAuAssociation later
        ''' recreates every link row for it.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
            Dim returnValue = New HashSet(Of RndvAu)(New AttributeDefinitionComparer)
            For Each compAttributeAssociation As RndvCompAu In ObjectFromSourceDB.RndvCompAu
                ' Attributes are looked up by both AU and AU_VERSION, while allergens, synonyms,
                ' groups and functions are looked up by ID alone.
                Dim associatedAttribute As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, compAttributeAssociation.AU, compAttributeAssociation.AU_VERSION)
                returnValue.Add(associatedAttribute)
            Next
            Return returnValue
        End Function

        ''' <summary>
        ''' The lookups and comparers follow the attribute pattern: one transfer object per distinct
        ''' allergen, synonym, group or function.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvAl() As HashSet(Of RndvAl)
            Dim returnValue = New HashSet(Of RndvAl)(New AllergenDefinitionComparer)
            For Each compAllergenAssociation As RndvCompAl In ObjectFromSourceDB.RndvCompAl
                Dim associatedAllergen As RndvAl = SyncCommon.GetAllergenByAssocId(SourceUnitOfWork, compAllergenAssociation.AL)
                returnValue.Add(associatedAllergen)
            Next
            Return returnValue
        End Function

        Private Function GetSetOfAssociatedRndvSyn() As HashSet(Of RndvSyn)
            Dim returnValue = New HashSet(Of RndvSyn)(New SynonymDefinitionComparer)
            For Each compSynonymAssociation As RndvCompSyn In ObjectFromSourceDB.RndvCompSyn
                Dim associatedSynonym As RndvSyn = SyncCommon.GetSynonymByAssocId(SourceUnitOfWork, compSynonymAssociation.SY)
                returnValue.Add(associatedSynonym)
            Next
            Return returnValue
        End Function

        Private Function GetSetOfAssociatedRndvGr() As HashSet(Of RndvGr)
            Dim returnValue = New HashSet(Of RndvGr)(New ComponentGroupDefinitionComparer)
            For Each compGroupAssociation As RndvCompGr In ObjectFromSourceDB.RndvCompGr
                Dim associatedGroup As RndvGr = SyncCommon.GetComponentGroupByAssocId(SourceUnitOfWork, compGroupAssociation.GR)
                returnValue.Add(associatedGroup)
            Next
            Return returnValue
        End Function

        Private Function GetSetOfAssociatedRndvFn() As HashSet(Of RndvFn)
            Dim returnValue = New HashSet(Of RndvFn)(New ComponentFunctionDefinitionComparer)
            For Each compFunctionAssociation As RndvCompFn In ObjectFromSourceDB.RndvCompFn
                Dim associatedFunction As RndvFn = SyncCommon.GetComponentFunctionByAssocId(SourceUnitOfWork, compFunctionAssociation.FN)
                returnValue.Add(associatedFunction)
            Next
            Return returnValue
        End Function

        ''' <summary>
        ''' Recreates every source link row for this attribute as a new row in the target.
        ''' </summary>
        Private Sub TransferCompAuAssociation(aAssociatedAuTransferObject As AuTransferObject)

            ' Filters by the attribute ID and by this component's own CP and VERSION, so only
            ' links belonging to this exact version are copied.
            Dim compDefinitionSourceEntities As List(Of RndvCompAu) = ObjectFromSourceDB.RndvCompAu _
            .Where(Function(x) x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU AndAlso
                    x.CP = ObjectFromSourceDB.CP AndAlso
                    x.VERSION = ObjectFromSourceDB.VERSION).ToList

            ' With an empty match nothing is written. ToList never returns Nothing, so the null
            ' test never fails.
            If compDefinitionSourceEntities IsNot Nothing AndAlso compDefinitionSourceEntities.Count > 0 Then
                For Each compDefinitionSourceEntity As RndvCompAu In compDefinitionSourceEntities
                    ' An AU_VERSION of -1 is kept as -1; any other value becomes the attribute's
                    ' new target VERSION. For example, source 3 with the attribute transferred as
                    ' version 5 gives 5. IIf evaluates both branches, so the attribute's
                    ' NewTargetObjectToTransfer must be non-null even for -1 rows.
                    Dim newAuVersion As Decimal = Convert.ToDecimal(IIf(compDefinitionSourceEntity.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                    ' AUSEQ and VALUE carry over unchanged, so several link rows to the same
                    ' attribute keep their sequence and value.
                    Dim entityToCreate As New RndvCompAu() With {
                        .CP = NewTargetObjectToTransfer.CP,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                        .AU_VERSION = newAuVersion,
                        .AUSEQ = compDefinitionSourceEntity.AUSEQ,
                        .VALUE = compDefinitionSourceEntity.VALUE
                    }
                    TargetUnitOfWork.SpecificationComponentAttributesRepository.Create(entityToCreate)
                    ' Language rows are copied after the link row is created, pairing each source
                    ' link with its new target row.
                    TransferLanguageEntities(compDefinitionSourceEntity, entityToCreate)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Allergen, synonym, group and function links carry only the key columns, so each new row
        ''' has just the new CP and VERSION plus the associated object's new target ID.
        ''' </summary>
        Private Sub TransferCompAlAssociation(aAssociatedAlTransferObject As AlTransferObject)

            Dim compDefinitionSourceEntities As List(Of RndvCompAl) = ObjectFromSourceDB.RndvCompAl _
            .Where(Function(x) x.AL = aAssociatedAlTransferObject.ObjectFromSourceDB.AL AndAlso
                    x.CP = ObjectFromSourceDB.CP AndAlso
                    x.VERSION = ObjectFromSourceDB.VERSION).ToList

            If compDefinitionSourceEntities IsNot Nothing AndAlso compDefinitionSourceEntities.Count > 0 Then
                For Each compDefinitionSourceEntity As RndvCompAl In compDefinitionSourceEntities
                    Dim entityToCreate As New RndvCompAl() With {
                        .CP = NewTargetObjectToTransfer.CP,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .AL = aAssociatedAlTransferObject.NewTargetObjectToTransfer.AL
                    }
                    TargetUnitOfWork.SpecificationComponentAllergensRepository.Create(entityToCreate)
                Next
            End If

        End Sub

        Private Sub TransferCompSynAssociation(aAssociatedSynTransferObject As SynTransferObject)

            Dim compDefinitionSourceEntities As List(Of RndvCompSyn) = ObjectFromSourceDB.RndvCompSyn _
            .Where(Function(x) x.SY = aAssociatedSynTransferObject.ObjectFromSourceDB.SY AndAlso
                    x.CP = ObjectFromSourceDB.CP AndAlso
                    x.VERSION = ObjectFromSourceDB.VERSION).ToList

            If compDefinitionSourceEntities IsNot Nothing AndAlso compDefinitionSourceEntities.Count > 0 Then
                For Each compDefinitionSourceEntity As RndvCompSyn In compDefinitionSourceEntities
                    Dim entityToCreate As New RndvCompSyn() With {
                     .CP = NewTargetObjectToTransfer.CP,
                     .VERSION = NewTargetObjectToTransfer.VERSION,
                     .SY = aAssociatedSynTransferObject.NewTargetObjectToTransfer.SY
                    }
                    TargetUnitOfWork.SpecificationComponentSynonymsRepository.Create(entityToCreate)
                Next
            End If

        End Sub

        Private Sub TransferCompGrAssociation(aAssociatedGrTransferObject As GrTransferObject)

            Dim compDefinitionSourceEntities As List(Of RndvCompGr) = ObjectFromSourceDB.RndvCompGr _
            .Where(Function(x) x.GR = aAssociatedGrTransferObject.ObjectFromSourceDB.GR AndAlso
                    x.CP = ObjectFromSourceDB.CP AndAlso
                    x.VERSION = ObjectFromSourceDB.VERSION).ToList

            If compDefinitionSourceEntities IsNot Nothing AndAlso compDefinitionSourceEntities.Count > 0 Then
                For Each compDefinitionSourceEntity As RndvCompGr In compDefinitionSourceEntities
                    Dim entityToCreate As New RndvCompGr() With {
                     .CP = NewTargetObjectToTransfer.CP,
                     .VERSION = NewTargetObjectToTransfer.VERSION,
                     .GR = aAssociatedGrTransferObject.NewTargetObjectToTransfer.GR
                    }
                    TargetUnitOfWork.SpecificationComponentGroupsRepository.Create(entityToCreate)
                Next
            End If

        End Sub

        Private Sub TransferCompFnAssociation(aAssociatedFnTransferObject As FnTransferObject)

            Dim compDefinitionSourceEntities As List(Of RndvCompFn) = ObjectFromSourceDB.RndvCompFn _
            .Where(Function(x) x.FN = aAssociatedFnTransferObject.ObjectFromSourceDB.FN AndAlso
                    x.CP = ObjectFromSourceDB.CP AndAlso
                    x.VERSION = ObjectFromSourceDB.VERSION).ToList

            If compDefinitionSourceEntities IsNot Nothing AndAlso compDefinitionSourceEntities.Count > 0 Then
                For Each compDefinitionSourceEntity As RndvCompFn In compDefinitionSourceEntities
                    Dim entityToCreate As New RndvCompFn() With {
                     .CP = NewTargetObjectToTransfer.CP,
                     .VERSION = NewTargetObjectToTransfer.VERSION,
                     .FN = aAssociatedFnTransferObject.NewTargetObjectToTransfer.FN
                    }
                    TargetUnitOfWork.SpecificationComponentFunctionsRepository.Create(entityToCreate)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Needs both SOURCE_CP and SOURCE_VERSION. If either is missing, or no row matches, the
        ''' property stays as it was and SetReferencedComponentIds leaves SOURCE_CP and
        ''' SOURCE_VERSION untouched.
        ''' </summary>
        Private Sub GetReferencedSourceComponent()
            If ObjectFromSourceDB IsNot Nothing AndAlso ObjectFromSourceDB.SOURCE_CP.HasValue AndAlso ObjectFromSourceDB.SOURCE_VERSION.HasValue Then
                ' Reads from the source unit of work, so the referenced component is wrapped as
                ' its own transfer object and can be transferred in its own right.
                Dim sourceComponentEntity As RndvComp = SourceUnitOfWork.SpecificationComponentRepository.Read _
                .Where(Function(x) x.CP = ObjectFromSourceDB.SOURCE_CP.Value AndAlso x.VERSION = ObjectFromSourceDB.SOURCE_VERSION.Value).FirstOrDefault()
                If sourceComponentEntity IsNot Nothing Then
                    ReferencedSourceComponent = New CompTransferObject(sourceComponentEntity, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as the source component, but driven by REC_CP and REC_VERSION.
        ''' </summary>
        Private Sub GetReferencedReconstitutionComponent()
            If ObjectFromSourceDB IsNot Nothing AndAlso ObjectFromSourceDB.REC_CP.HasValue AndAlso ObjectFromSourceDB.REC_VERSION.HasValue Then
                Dim reconstitutionComponentEntity As RndvComp = SourceUnitOfWork.SpecificationComponentRepository.Read _
                .Where(Function(x) x.CP = ObjectFromSourceDB.REC_CP.Value AndAlso x.VERSION = ObjectFromSourceDB.REC_VERSION.Value).FirstOrDefault()
                If reconstitutionComponentEntity IsNot Nothing Then
                    ReferencedReconstitutionComponent = New CompTransferObject(reconstitutionComponentEntity, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Copies the referenced components' new target CP and VERSION into the entity. If a
        ''' referenced object has no NewTargetObjectToTransfer yet, the access throws
        ''' NullReferenceException, so referenced data must be transferred before this component.
        ''' </summary>
        Private Sub SetReferencedComponentIds(aEntity As RndvComp)

            If ReferencedSourceComponent IsNot Nothing Then
                Dim sourceComponentTO As CompTransferObject = CType(ReferencedSourceComponent, CompTransferObject)
                aEntity.SOURCE_CP = sourceComponentTO.NewTargetObjectToTransfer.CP
                aEntity.SOURCE_VERSION = sourceComponentTO.NewTargetObjectToTransfer.VERSION
            End If

            ' REC_FACTOR is left unchanged here; only the reconstitution component keys are
            ' remapped.
            If ReferencedReconstitutionComponent IsNot Nothing Then
                Dim reconstitutionComponentTO As CompTransferObject = CType(ReferencedReconstitutionComponent, CompTransferObject)
                aEntity.REC_CP = reconstitutionComponentTO.NewTargetObjectToTransfer.CP
                aEntity.REC_VERSION = reconstitutionComponentTO.NewTargetObjectToTransfer.VERSION
            End If

        End Sub

    End Class

End Namespace
