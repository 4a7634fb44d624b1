' Copies one versioned component record from a source unit of work to a target one, together with
' its attribute, allergen, synonym, group and function links and the components it references as
' source or reconstitution. GetReferencedData wraps the referenced components in new
' CompTransferObject instances, and SetSpecificEntityProperties later copies their target keys
' into this component's row, so those references must already have a target entity.
' GetAssociatedTransferObjects fills five lists of child transfer objects and sets a flag, and
' TransferAssociations refuses to run until that flag is set. For each child it then writes one
' target link row per matching source link row, using the child's new target keys.
Imports System.Globalization
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Customizations.Interfaces
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects

    Public Class CompTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvComp, RndvCompHs)


#Region "Attributes"

        ''' <summary>
        ''' Set only at the end of GetAssociatedTransferObjects; TransferAssociations checks it and
        ''' throws if the five association lists were never filled.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean

        ''' <summary>
        ''' Each of these five lists holds only the child type its Get method adds, which lets
        ''' TransferAssociations cast every element to that type in its For Each loops.
        ''' </summary>
        Protected Overridable Property AssociatedAttributes As List(Of ITransferObject) = New List(Of ITransferObject)()
        Protected Overridable Property AssociatedAllergens As List(Of ITransferObject) = New List(Of ITransferObject)()
        Protected Overridable Property AssociatedSynonyms As List(Of ITransferObject) = New List(Of ITransferObject)()
        Protected Overridable Property AssociatedGroups As List(Of ITransferObject) = New List(Of ITransferObject)()
        Protected Overridable Property AssociatedFunctions As List(Of ITransferObject) = New List(Of ITransferObject)()
        ''' <summary>
        ''' Stays Nothing unless the source row has both SOURCE_CP and SOURCE_VERSION and a matching
        ''' component exists in the source repository; SetReferencedComponentIds skips the SOURCE
        ''' columns while it is Nothing.
        ''' </summary>
        Protected Overridable Property ReferencedSourceComponent As ITransferObject
        ''' <summary>
        ''' Follows the same rule as ReferencedSourceComponent but uses REC_CP and REC_VERSION, and
        ''' drives the REC columns of the target row.
        ''' </summary>
        Protected Overridable Property ReferencedReconstitutionComponent As ITransferObject

#End Region ' Attributes

#Region "Properties"

        ''' <summary>
        ''' GetReferencedData appends to this list without clearing it, so a second call would add
        ''' the same references again.
        ''' </summary>
        Protected Overridable Property ReferencedData As List(Of ITransferObject) = New List(Of ITransferObject)()

        ' Overridden
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvCompHs)
            Get
                ' History rows go to the component history repository of the target unit of work,
                ' not the source.
                Return TargetUnitOfWork.SpecificationComponentHistoryRepository
            End Get
        End Property

        ' Overridden
        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvComp)
            Get
                ' New component rows are written through the target unit of work's component
                ' repository.
                Return TargetUnitOfWork.SpecificationComponentRepository
            End Get
        End Property

#End Region ' Properties

#Region "Constructor"

        ' from Version Tab -> Update
        Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aStatusModifierApi As IStatusModifierApi, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            ' Passes the DTO straight to the base class, which identifies the component to load.
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ' recursive call
        Public Sub New(ByVal aEntity As RndvComp, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aStatusModifierApi As IStatusModifierApi, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            ' Builds the DTO from an already loaded entity, taking its short description and
            ' version and fixing the type to ObjectType.C; GetReferencedSourceComponent and
            ' GetReferencedReconstitutionComponent use this constructor to wrap referenced
            ' components.
            MyBase.New(New SyncObjectDTO With {
                .ShortDescription = aEntity.SHORT_DESC,
                .Type = ObjectType.C,
                .Version = aEntity.VERSION
            }, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ' from Transfer Tab objects
        Public Sub New()

        End Sub

#End Region ' Constructor

#Region "Overridden Methods"

        ' Overridden
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvComp
            ' Copies the scalar columns one by one, including the SOURCE and REC reference keys,
            ' so the copy starts with the source's references; the association collections such as
            ' RndvCompAu are not set here.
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

        ' Overridden
        Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvComp, ByVal aID As Decimal)
            ' Gives the target row the supplied key instead of the source CP, then overwrites the
            ' reference columns with the referenced components' target keys.
            aTargetEntity.CP = aID
            ' Relies on GetReferencedData having run and on each referenced component already
            ' holding a NewTargetObjectToTransfer, because SetReferencedComponentIds reads its CP
            ' and VERSION.
            SetReferencedComponentIds(aTargetEntity)
        End Sub


        ''' <summary>
        ''' Keeps the source CP on the target row, unlike the overload that takes a new ID; the
        ''' reference columns are remapped the same way.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvComp, ByVal aSourceEntity As RndvComp)
            aTargetEntity.CP = aSourceEntity.CP
            SetReferencedComponentIds(aTargetEntity)
        End Sub

        ' Overridden
        Protected Overrides Sub SetSpecificHistoryEntityProperties(ByVal aTargetEntity As RndvComp, ByVal aTargetHistoryEntity As RndvCompHs)
            ' Ties the history row to the target component by copying its CP and VERSION, so the
            ' target entity must be populated first.
            aTargetHistoryEntity.CP = aTargetEntity.CP
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            ' Each history row written here is marked with the Created description of the What
            ' enum.
            aTargetHistoryEntity.WHAT = [What].Created.GetDescription()
        End Sub

        ' Overridden
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            ' Each call builds deduplicated entity sets from the source row's link collections and
            ' wraps each entity in a new child transfer object.
            GetAssociatedAttributes()
            GetAssociatedAllergens()
            GetAssociatedSynonyms()
            GetAssociatedGroups()
            GetAssociatedFunctions()

            ' Appends to the base AssociatedTransferObjects list, which is not cleared here, so
            ' calling this method twice would add every child again.
            AssociatedTransferObjects.AddRange(AssociatedAttributes)
            AssociatedTransferObjects.AddRange(AssociatedAllergens)
            AssociatedTransferObjects.AddRange(AssociatedSynonyms)
            AssociatedTransferObjects.AddRange(AssociatedGroups)
            AssociatedTransferObjects.AddRange(AssociatedFunctions)

            GetAssociationsInvoked = True

            Return AssociatedTransferObjects
        End Function

        ' Overridden
        Protected Overrides Sub TransferAssociations()
            ' The per-type lists are empty until GetAssociatedTransferObjects runs; the error is
            ' logged and then thrown as a SynchronizationException, so nothing is written.
            If Not GetAssociationsInvoked Then
                Logger.Instance.Error($"Association transfer can not execute without getting associations.")
                Throw New SynchronizationException($"Association transfer can not execute without getting associations.")
            End If

            ' Each child must have its own target entity by now, since the Transfer methods read
            ' the child's NewTargetObjectToTransfer keys.
            For Each item As AuTransferObject In AssociatedAttributes
                TransferCompAuAssociation(item)
            Next item

            For Each item As AlTransferObject In AssociatedAllergens
                TransferCompAlAssociation(item)
            Next item

            For Each item As SynTransferObject In AssociatedSynonyms
                TransferCompSynAssociation(item)
            Next item

            For Each item As GrTransferObject In AssociatedGroups
                TransferCompGrAssociation(item)
            Next item

            For Each item As FnTransferObject In AssociatedFunctions
                TransferCompFnAssociation(item)
            Next item
        End Sub

        ' virtual in base class; File, Material and Specification specific implementation
        Protected Overrides Sub TransferRelatedData()
            ' currently there is no related data to transfer
        End Sub

        ' Virtual
        Protected Overrides Sub GetAccessRights(ByVal aSourceEntity As RndvComp)

        End Sub

        ' Overridden
        Protected Overrides Sub SetNewTargetObjectToTransfer(ByVal aTransferObject As Object)
            ' Takes over the target entity of another transfer object; a different type raises
            ' InvalidCastException from CType.
            Me.NewTargetObjectToTransfer = (CType(aTransferObject, CompTransferObject)).NewTargetObjectToTransfer
        End Sub

        ' base class; File, Material and Specification specific implementation
        Protected Overrides Sub OperationalLifecycleExists()

        End Sub

        ' base class; File, Material and Specification specific implementation
        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvComp)

        End Sub

        ''' <summary>
        ''' Builds the references from the source row's SOURCE and REC keys and returns only those
        ''' that were found, so the list may hold zero, one or two components.
        ''' </summary>
        Protected Overrides Function GetReferencedData() As List(Of ITransferObject)
            GetReferencedSourceComponent()
            GetReferencedReconstitutionComponent()

            If ReferencedSourceComponent IsNot Nothing Then ReferencedData.Add(ReferencedSourceComponent)
            If ReferencedReconstitutionComponent IsNot Nothing Then ReferencedData.Add(ReferencedReconstitutionComponent)

            Return ReferencedData
        End Function

#End Region ' Overridden Methods

#Region "Private Methods"

        Private Sub GetAssociatedAttributes()
            ' The set's comparer collapses entities that several link rows point to, so each
            ' attribute yields one child transfer object.
            Dim associatedRndvAu As HashSet(Of RndvAu) = GetSetOfAssociatedRndvAu()

            For Each item In associatedRndvAu
                ' Attribute children get the status modifier API; the other four child types are
                ' built without it.
                AssociatedAttributes.Add(New AuTransferObject(item, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
            Next item
        End Sub


        Private Sub GetAssociatedAllergens()
            Dim associatedRndvAl As HashSet(Of RndvAl) = GetSetOfAssociatedRndvAl()

            For Each item In associatedRndvAl
                AssociatedAllergens.Add(New AlTransferObject(item, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next item
        End Sub


        Private Sub GetAssociatedSynonyms()
            Dim associatedRndvSyn As HashSet(Of RndvSyn) = GetSetOfAssociatedRndvSyn()

            For Each item In associatedRndvSyn
                AssociatedSynonyms.Add(New SynTransferObject(item, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next item
        End Sub

        Private Sub GetAssociatedGroups()
            Dim associatedRndvGr As HashSet(Of RndvGr) = GetSetOfAssociatedRndvGr()

            For Each item In associatedRndvGr
                AssociatedGroups.Add(New GrTransferObject(item, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next item
        End Sub

        Private Sub GetAssociatedFunctions()
            Dim associatedRndvFn As HashSet(Of RndvFn) = GetSetOfAssociatedRndvFn()

            For Each item In associatedRndvFn
                AssociatedFunctions.Add(New FnTransferObject(item, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next item
        End Sub

        Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
            ' Attributes are looked up by both AU and AU_VERSION, while allergens, synonyms,
            ' groups and functions below are looked up by id alone.
            Dim associatedRndvAu As HashSet(Of RndvAu) = New HashSet(Of RndvAu)(New AttributeDefinitionComparer())        ' avoid duplicate instances

            For Each sourceAssociation In ObjectFromSourceDB.RndvCompAu
                Dim associatedAttribute As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, sourceAssociation.AU, sourceAssociation.AU_VERSION)
                ' HashSet.Add quietly ignores an entity the comparer treats as already present, so
                ' two link rows to the same attribute give one entry.
                associatedRndvAu.Add(associatedAttribute)
            Next sourceAssociation

            Return associatedRndvAu
        End Function

        Private Function GetSetOfAssociatedRndvAl() As HashSet(Of RndvAl)
            Dim associatedRndvAl As HashSet(Of RndvAl) = New HashSet(Of RndvAl)(New AllergenDefinitionComparer())        ' avoid duplicate instances

            For Each sourceAssociation In ObjectFromSourceDB.RndvCompAl
                ' Fetches the allergen entity from the source unit of work by the link's AL value
                ' before it is added to the set.
                Dim associatedAllergen As RndvAl = SyncCommon.GetAllergenByAssocId(SourceUnitOfWork, sourceAssociation.AL)
                associatedRndvAl.Add(associatedAllergen)
            Next sourceAssociation

            Return associatedRndvAl
        End Function

        Private Function GetSetOfAssociatedRndvSyn() As HashSet(Of RndvSyn)
            Dim associatedRndvSyn As HashSet(Of RndvSyn) = New HashSet(Of RndvSyn)(New SynonymDefinitionComparer())        ' avoid duplicate instances

            For Each sourceAssociation In ObjectFromSourceDB.RndvCompSyn
                ' Fetches the synonym entity from the source unit of work by the link's SY value.
                Dim associatedSynonym As RndvSyn = SyncCommon.GetSynonymByAssocId(SourceUnitOfWork, sourceAssociation.SY)
                associatedRndvSyn.Add(associatedSynonym)
            Next sourceAssociation

            Return associatedRndvSyn
        End Function

        Private Function GetSetOfAssociatedRndvGr() As HashSet(Of RndvGr)
            Dim associatedRndvGr As HashSet(Of RndvGr) = New HashSet(Of RndvGr)(New ComponentGroupDefinitionComparer())        ' avoid duplicate instances

            For Each sourceAssociation In ObjectFromSourceDB.RndvCompGr
                ' Fetches the group entity from the source unit of work by the link's GR value.
                Dim associatedGroup As RndvGr = SyncCommon.GetComponentGroupByAssocId(SourceUnitOfWork, sourceAssociation.GR)
                associatedRndvGr.Add(associatedGroup)
            Next sourceAssociation

            Return associatedRndvGr
        End Function

        Private Function GetSetOfAssociatedRndvFn() As HashSet(Of RndvFn)
            Dim associatedRndvFn As HashSet(Of RndvFn) = New HashSet(Of RndvFn)(New ComponentFunctionDefinitionComparer())        ' avoid duplicate instances

            For Each sourceAssociation In ObjectFromSourceDB.RndvCompFn
                ' Fetches the function entity from the source unit of work by the link's FN value.
                Dim associatedFunction As RndvFn = SyncCommon.GetComponentFunctionByAssocId(SourceUnitOfWork, sourceAssociation.FN)
                associatedRndvFn.Add(associatedFunction)
            Next sourceAssociation

            Return associatedRndvFn
        End Function

        Private Sub TransferCompAuAssociation(ByVal aAssociatedAuTransferObject As AuTransferObject)
            ' Selects the source link rows for this attribute and for this exact component CP and
            ' VERSION; one target row is created per match, so two matching rows give two target
            ' rows.
            Dim associations = ObjectFromSourceDB.RndvCompAu.Where(Function(x) x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU AndAlso
                                                                               x.CP = Me.ObjectFromSourceDB.CP AndAlso
                                                                               x.VERSION = Me.ObjectFromSourceDB.VERSION).ToList()
            If associations IsNot Nothing AndAlso associations.Count > 0 Then
                For Each association In associations
                    ' A source AU_VERSION of -1 is kept as -1; any other value is replaced by the
                    ' attribute's new target version. For example, source 3 with a target
                    ' attribute at version 1 stores 1. IIf evaluates both branches and returns
                    ' Object, so the child's target VERSION is read even for -1 and
                    ' Convert.ToDecimal turns the result back into a Decimal.
                    Dim AU_VERSION As Decimal = Convert.ToDecimal(IIf(association.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                    ' CP and VERSION come from this component's target entity and AU from the
                    ' child's, while AUSEQ and VALUE are copied unchanged from the source link.
                    Dim newEntityToCreate As RndvCompAu = New RndvCompAu With {.CP = NewTargetObjectToTransfer.CP, .VERSION = NewTargetObjectToTransfer.VERSION, .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU, .AU_VERSION = AU_VERSION, .AUSEQ = association.AUSEQ, .VALUE = association.VALUE}

                    TargetUnitOfWork.SpecificationComponentAttributesRepository.Create(newEntityToCreate)

                    ' Language entities of the link row are copied after the target link is
                    ' created, pairing the source row with its new counterpart.
                    TransferLanguageEntities(association, newEntityToCreate)
                Next association
            End If
        End Sub

        Private Sub TransferCompAlAssociation(ByVal aAssociatedAlTransferObject As AlTransferObject)
            ' Matches source allergen links on AL and on this component's CP and VERSION; only the
            ' keys are rebuilt, using the target component and allergen.
            Dim associations = ObjectFromSourceDB.RndvCompAl.Where(Function(x) x.AL = aAssociatedAlTransferObject.ObjectFromSourceDB.AL AndAlso
                                                                               x.CP = Me.ObjectFromSourceDB.CP AndAlso
                                                                               x.VERSION = Me.ObjectFromSourceDB.VERSION).ToList()
            If associations IsNot Nothing AndAlso associations.Count > 0 Then
                For Each association In associations
                    Dim newEntityToCreate As RndvCompAl = New RndvCompAl With {.CP = NewTargetObjectToTransfer.CP, .VERSION = NewTargetObjectToTransfer.VERSION, .AL = aAssociatedAlTransferObject.NewTargetObjectToTransfer.AL}
                    TargetUnitOfWork.SpecificationComponentAllergensRepository.Create(newEntityToCreate)
                Next association
            End If
        End Sub

        Private Sub TransferCompSynAssociation(ByVal aAssociatedSynTransferObject As SynTransferObject)
            ' Matches source synonym links on SY and this component's CP and VERSION, and writes
            ' each with the target keys.
            Dim associations = ObjectFromSourceDB.RndvCompSyn.Where(Function(x) x.SY = aAssociatedSynTransferObject.ObjectFromSourceDB.SY AndAlso
                                                                               x.CP = Me.ObjectFromSourceDB.CP AndAlso
                                                                               x.VERSION = Me.ObjectFromSourceDB.VERSION).ToList()
            If associations IsNot Nothing AndAlso associations.Count > 0 Then
                For Each association In associations
                    Dim newEntityToCreate As RndvCompSyn = New RndvCompSyn With {.CP = NewTargetObjectToTransfer.CP, .VERSION = NewTargetObjectToTransfer.VERSION, .SY = aAssociatedSynTransferObject.NewTargetObjectToTransfer.SY}
                    TargetUnitOfWork.SpecificationComponentSynonymsRepository.Create(newEntityToCreate)
                Next association
            End If
        End Sub


        Private Sub TransferCompGrAssociation(ByVal aAssociatedGrTransferObject As GrTransferObject)
            ' Matches source group links on GR and this component's CP and VERSION, and writes
            ' each with the target keys.
            Dim associations = ObjectFromSourceDB.RndvCompGr.Where(Function(x) x.GR = aAssociatedGrTransferObject.ObjectFromSourceDB.GR AndAlso
                                                                               x.CP = Me.ObjectFromSourceDB.CP AndAlso
                                                                               x.VERSION = Me.ObjectFromSourceDB.VERSION).ToList()
            If associations IsNot Nothing AndAlso associations.Count > 0 Then
                For Each association In associations
                    Dim newEntityToCreate As RndvCompGr = New RndvCompGr With {.CP = NewTargetObjectToTransfer.CP, .VERSION = NewTargetObjectToTransfer.VERSION, .GR = aAssociatedGrTransferObject.NewTargetObjectToTransfer.GR}
                    TargetUnitOfWork.SpecificationComponentGroupsRepository.Create(newEntityToCreate)
                Next association
            End If
        End Sub

        ' used in Transfer Associations
        Private Sub TransferCompFnAssociation(ByVal aAssociatedFnTransferObject As FnTransferObject)
            ' Matches source function links on FN and this component's CP and VERSION, and writes
            ' each with the target keys.
            Dim associations = ObjectFromSourceDB.RndvCompFn.Where(Function(x) x.FN = aAssociatedFnTransferObject.ObjectFromSourceDB.FN AndAlso
                                                                               x.CP = Me.ObjectFromSourceDB.CP AndAlso
                                                                               x.VERSION = Me.ObjectFromSourceDB.VERSION).ToList()
            If associations IsNot Nothing AndAlso associations.Count > 0 Then
                For Each association In associations
                    Dim newEntityToCreate As RndvCompFn = New RndvCompFn With {.CP = NewTargetObjectToTransfer.CP, .VERSION = NewTargetObjectToTransfer.VERSION, .FN = aAssociatedFnTransferObject.NewTargetObjectToTransfer.FN}
                    TargetUnitOfWork.SpecificationComponentFunctionsRepository.Create(newEntityToCreate)
                Next association
            End If
        End Sub

        Private Sub GetReferencedSourceComponent()

            ' Both key parts are nullable and both must be present; a row with only SOURCE_CP set
            ' is treated as having no source component.
            If ObjectFromSourceDB IsNot Nothing AndAlso
               ObjectFromSourceDB.SOURCE_CP IsNot Nothing AndAlso ObjectFromSourceDB.SOURCE_VERSION IsNot Nothing Then

                ' Reads from the source repository, so the referenced component must exist in the
                ' source data; FirstOrDefault returns Nothing if it doesn't, and the reference
                ' stays unset.
                Dim referencedObject = SourceUnitOfWork.SpecificationComponentRepository.Read().Where(Function(x) x.CP = ObjectFromSourceDB.SOURCE_CP.Value AndAlso
                                                                                                  x.VERSION = ObjectFromSourceDB.SOURCE_VERSION.Value).FirstOrDefault()
                If referencedObject IsNot Nothing Then
                    ' Creates a nested transfer object, so the referenced component can itself be
                    ' transferred and can resolve its own references.
                    ReferencedSourceComponent = New CompTransferObject(referencedObject, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                End If
            End If
        End Sub

        Private Sub GetReferencedReconstitutionComponent()

            ' Uses the same rule as the source reference: REC_CP and REC_VERSION must both have
            ' values.
            If ObjectFromSourceDB IsNot Nothing AndAlso
               ObjectFromSourceDB.REC_CP IsNot Nothing AndAlso ObjectFromSourceDB.REC_VERSION IsNot Nothing Then

                ' Looks up the reconstitution component by exact CP and VERSION in the source
                ' repository; no match leaves ReferencedReconstitutionComponent as Nothing.
                Dim referencedObject = SourceUnitOfWork.SpecificationComponentRepository.Read().Where(Function(x) x.CP = ObjectFromSourceDB.REC_CP.Value AndAlso
                                                                                                  x.VERSION = ObjectFromSourceDB.REC_VERSION.Value).FirstOrDefault()
                If referencedObject IsNot Nothing Then
                    ReferencedReconstitutionComponent = New CompTransferObject(referencedObject, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                End If
            End If
        End Sub

        Private Sub SetReferencedComponentIds(ByVal aEntity As RndvComp)
            ' With no reference resolved, the SOURCE columns keep whatever
            ' GetSourceObjectShallowCopy copied from the source row.
            If ReferencedSourceComponent IsNot Nothing Then
                Dim refSourceComp As CompTransferObject = CType(ReferencedSourceComponent, CompTransferObject)
                ' The target keys replace the copied source keys. For example, a source row
                ' pointing to CP 10 version 2, whose referenced component was stored in the target
                ' as CP 57 version 1, ends up pointing to 57 and 1.
                aEntity.SOURCE_CP = refSourceComp.NewTargetObjectToTransfer.CP
                aEntity.SOURCE_VERSION = refSourceComp.NewTargetObjectToTransfer.VERSION
            End If

            If ReferencedReconstitutionComponent IsNot Nothing Then
                Dim refRecComp As CompTransferObject = CType(ReferencedReconstitutionComponent, CompTransferObject)
                ' Points REC_CP and REC_VERSION at the reconstitution component's target row in
                ' the same way.
                aEntity.REC_CP = refRecComp.NewTargetObjectToTransfer.CP
                aEntity.REC_VERSION = refRecComp.NewTargetObjectToTransfer.VERSION
            End If
        End Sub

#End Region ' PrivateMethods

    End Class

End Namespace
