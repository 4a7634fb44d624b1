' Copies one RndvEq record, with the rows that hang off it, from a source unit of work into a
' target unit of work, by filling in the hooks of GenericTransferObjectWithoutVersioning. The work
' is split into a gathering phase and a writing phase that share state through the Associated
' lists and ReferencedLocation. GetReferencedData wraps the source LO row in an LoTransferObject.
' GetAssociatedTransferObjects builds child transfer objects for the linked Au, Cp, Eq and EqTp
' records and for the St and Mt named by RndvEqInt rows, then sets GetAssociationsInvoked.
' TransferAssociations refuses to run until that flag is set. It deletes the target's existing
' link rows and recreates them from source, keyed by each child's NewTargetObjectToTransfer.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
''' <summary>
''' Binds the generic transfer pipeline to RndvEq and its history type RndvEqHs. The overrides below
''' supply the repositories, the copying and the key rules for this entity.
''' </summary>
Public Class EqTransferObject
    Inherits GenericTransferObjectWithoutVersioning(Of RndvEq, RndvEqHs)


    'These are abstract property overrides
    Protected Overrides Property GetAssociationsInvoked As Boolean

    ''' <summary>
    ''' Resolved on every read from TargetUnitOfWork rather than cached, so it always points into
    ''' the current target unit of work.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvEqHs)
        Get
            Return TargetUnitOfWork.EquipmentHistoryRepository
        End Get
    End Property

    ''' <summary>
    ''' Like the history repository, read fresh from TargetUnitOfWork each time.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvEq)
        Get
            Return TargetUnitOfWork.EquipmentRepository
        End Get
    End Property
    'End of abstract property overrides

    Protected Overridable Property AssociatedAttributes As New List(Of ITransferObject)
    ''' <summary>
    ''' Holds only CpTransferObject items: TransferAssociations casts each entry to CpTransferObject
    ''' in its For Each, so any other type would throw InvalidCastException there.
    ''' </summary>
    Protected Overridable Property AssociatedComponents As New List(Of ITransferObject)
    ''' <summary>
    ''' Holds only EqTransferObject items, built by GetAssociatedEquipments from the RndvEqEq child
    ''' rows; TransferAssociations casts each entry to EqTransferObject.
    ''' </summary>
    Protected Overridable Property AssociatedEquipments As New List(Of ITransferObject)
    ''' <summary>
    ''' Holds only EqTpTransferObject items, which TransferAssociations casts back to that type.
    ''' </summary>
    Protected Overridable Property AssociatedEquipmentTypes As New List(Of ITransferObject)
    ''' <summary>
    ''' Filled only as a side effect of GetAssociatedInterventions, with one StTransferObject per
    ''' distinct short description and version. TransferAssociations has no loop over this list; its
    ''' items are reached through the Item1 of the AssociatedInterventions tuples.
    ''' </summary>
    Protected Overridable Property AssociatedSampleTypes As New List(Of ITransferObject)
    Protected Overridable Property AssociatedMethods As New List(Of ITransferObject)
    ''' <summary>
    ''' One tuple per source RndvEqInt row that names an ST, an MT or both; Item3 is the source row.
    ''' Item1 and Item2 are the same instances stored in AssociatedSampleTypes and
    ''' AssociatedMethods, so the target keys read from them later belong to the objects handed out
    ''' by GetAssociatedTransferObjects.
    ''' </summary>
    Protected Overridable Property AssociatedInterventions As New List(Of Tuple(Of StTransferObject, MtTransferObject, RndvEqInt))

    ''' <summary>
    ''' Set by GetReferencedLocation only when the source row has an LO value; it is always an
    ''' LoTransferObject underneath. While it is Nothing, SetSpecificEntityProperties leaves the
    ''' target LO untouched, but CopySourceObjectToNewTargetObject clears it.
    ''' </summary>
    Protected Overridable Property ReferencedLocation As ITransferObject
    ''' <summary>
    ''' Appended to by GetReferencedData and never cleared, so each call adds the location again.
    ''' </summary>
    Protected Overridable Property ReferencedData As List(Of ITransferObject) = New List(Of ITransferObject)


    ''' <summary>
    ''' The base constructor takes no IStatusModifierApi, so it is stored here; it is passed on to
    ''' the Au, Eq, EqTp, St and Mt child transfer objects, though not to Cp or Lo.
    ''' </summary>
    Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
        Me.StatusModifierApi = aStatusModifierApi
    End Sub


    ''' <summary>
    ''' Builds the SyncObjectDTO from the entity's SHORT_DESC and VERSION with ObjectType.Equipment.
    ''' GetAssociatedEquipments uses this constructor to turn each child RndvEq into its own
    ''' EqTransferObject.
    ''' </summary>
    Sub New(aEntity As RndvEq, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(New SyncObjectDTO With
                        {
                            .ShortDescription = aEntity.SHORT_DESC,
                            .Type = ObjectType.Equipment,
                            .Version = aEntity.VERSION
                        },
                        aSourceUoW,
                        aTargetUoW,
                        aSyncCommon,
                        aLanguageEntityTransferer)

        Me.StatusModifierApi = aStatusModifierApi
    End Sub


    ''' <summary>
    ''' Only the Associated lists and ReferencedData get created, by their initializers;
    ''' StatusModifierApi and every dependency held by the base stay unset.
    ''' </summary>
    Sub New()
    End Sub


    ''' <summary>
    ''' Copies only the scalar columns into a new, detached RndvEq. Navigation members such as
    ''' RndvEqAu, RndvEqInt or RndvEqCat are not assigned, so the copy carries no child rows.
    ''' </summary>
    Protected Overrides Function GetSourceObjectShallowCopy() As RndvEq
        Return New RndvEq With
        {
            .EQ = ObjectFromSourceDB.EQ,
            .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
            .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
            .VERSION = ObjectFromSourceDB.VERSION,
            .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
            .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
            .SERIAL_NO = ObjectFromSourceDB.SERIAL_NO,
            .SUPPLIER = ObjectFromSourceDB.SUPPLIER,
            .LO = ObjectFromSourceDB.LO,
            .INVEST_COST = ObjectFromSourceDB.INVEST_COST,
            .INVEST_UNIT = ObjectFromSourceDB.INVEST_UNIT,
            .USAGE_COST = ObjectFromSourceDB.USAGE_COST,
            .USAGE_UNIT = ObjectFromSourceDB.USAGE_UNIT,
            .INSTALL_DATE = ObjectFromSourceDB.INSTALL_DATE,
            .IN_SERVICE_DATE = ObjectFromSourceDB.IN_SERVICE_DATE,
            .ACCESSORIES = ObjectFromSourceDB.ACCESSORIES,
            .OPERATION = ObjectFromSourceDB.OPERATION,
            .OPERATION_DOC = ObjectFromSourceDB.OPERATION_DOC,
            .OPERATION_DOC_VERSION = ObjectFromSourceDB.OPERATION_DOC_VERSION,
            .USAGE = ObjectFromSourceDB.USAGE,
            .USAGE_DOC = ObjectFromSourceDB.USAGE_DOC,
            .USAGE_DOC_VERSION = ObjectFromSourceDB.USAGE_DOC_VERSION,
            .EQ_CLASS = ObjectFromSourceDB.EQ_CLASS,
            .EQ_COMPONENT = ObjectFromSourceDB.EQ_COMPONENT,
            .KEEP_CTOLD = ObjectFromSourceDB.KEEP_CTOLD,
            .KEEP_CTOLD_UNIT = ObjectFromSourceDB.KEEP_CTOLD_UNIT,
            .IS_TEMPLATE = ObjectFromSourceDB.IS_TEMPLATE,
            .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
            .LOG_HS = ObjectFromSourceDB.LOG_HS,
            .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
            .ACTIVE = ObjectFromSourceDB.ACTIVE,
            .WARN_LEVEL = ObjectFromSourceDB.WARN_LEVEL,
            .LC = ObjectFromSourceDB.LC,
            .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
            .SS = ObjectFromSourceDB.SS,
            .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED,
            .CATEGORY = ObjectFromSourceDB.CATEGORY,
            .LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED
        }
    End Function

    ''' <summary>
    ''' Uses the key supplied by the caller rather than the source EQ. The referenced location's
    ''' NewTargetObjectToTransfer must already exist here, because reading its LO from Nothing would
    ''' throw NullReferenceException.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvEq, aID As Decimal)
        aTargetEntity.EQ = aID
        If ReferencedLocation IsNot Nothing Then aTargetEntity.LO = CType(ReferencedLocation, LoTransferObject).NewTargetObjectToTransfer.LO
    End Sub

    ''' <summary>
    ''' Keeps the source EQ as the target key, so the record has the same key on both sides; LO
    ''' follows the same rule as the overload above.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvEq, aSourceEntity As RndvEq)
        aTargetEntity.EQ = aSourceEntity.EQ
        If ReferencedLocation IsNot Nothing Then aTargetEntity.LO = CType(ReferencedLocation, LoTransferObject).NewTargetObjectToTransfer.LO
    End Sub

    ''' <summary>
    ''' The history row copies EQ and VERSION from the target entity and takes WHAT from the
    ''' description of What.EquipmentTransferred.
    ''' </summary>
    Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvEq, aTargetHistoryEntity As RndvEqHs)
        aTargetHistoryEntity.EQ = aTargetEntity.EQ
        aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
        aTargetHistoryEntity.WHAT = What.EquipmentTransferred.GetDescription
    End Sub

    ''' <summary>
    ''' Gathers every child in a fixed order and appends it to the inherited
    ''' AssociatedTransferObjects. Nothing here clears any list, so each call appends again. The
    ''' AssociatedInterventions tuples are not added, because they are not ITransferObject
    ''' instances; their St and Mt parts reach the result through AssociatedSampleTypes and
    ''' AssociatedMethods.
    ''' </summary>
    Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
        GetAssociatedAttributes()
        GetAssociatedComponents()
        GetAssociatedEquipments()
        GetAssociatedEquipmentTypes()
        ' Must run before the AddRange calls for AssociatedSampleTypes and AssociatedMethods,
        ' because it is the only code that fills those two lists.
        GetAssociatedInterventions()

        ' The result is ordered attributes, components, equipments, equipment types, sample types,
        ' methods.
        AssociatedTransferObjects.AddRange(AssociatedAttributes)
        AssociatedTransferObjects.AddRange(AssociatedComponents)
        AssociatedTransferObjects.AddRange(AssociatedEquipments)
        AssociatedTransferObjects.AddRange(AssociatedEquipmentTypes)
        AssociatedTransferObjects.AddRange(AssociatedSampleTypes)
        AssociatedTransferObjects.AddRange(AssociatedMethods)

        ' TransferAssociations checks this flag before it touches the target.
        GetAssociationsInvoked = True

        Return AssociatedTransferObjects
    End Function

    ''' <summary>
    ''' Works by deleting and then recreating. Every link row of ObjectFromTargetDB is removed, then
    ''' each kind is rebuilt from the source rows. Before each Create, the target is checked through
    ''' ReadLocal for a matching row.
    ''' </summary>
    Protected Overrides Sub TransferAssociations()
        ' Checked before the removals, so target link rows are never deleted when the lists that
        ' would recreate them were never filled.
        If Not GetAssociationsInvoked Then
            Logger.Instance.Error("Association transfer can not execute without getting associations.")
            Throw New SynchronizationException("Association transfer can not execute without getting associations.")
        End If

        'First remove associations that could have been deleted
        RemoveEqAuAssociationsFromTarget()
        ' All six removals finish before any link is created, so no row created below is removed
        ' in the same pass.
        RemoveEqEqAssociationsFromTarget()
        RemoveEqEqTpAssociationsFromTarget()
        RemoveEqMrAssociationsFromTarget()
        RemoveEqCtAssociationsFromTarget()
        RemoveEqIntAssociationsFromTarget()

        'Now transfer (or update) all associations
        For Each lAssociatedAuTransferObject As AuTransferObject In AssociatedAttributes
            TransferEqAuAssociation(lAssociatedAuTransferObject)
        Next
        For Each lAssociatedCpTransferObject As CpTransferObject In AssociatedComponents
            ' Component links are stored as RndvEqMr rows keyed by CP, so components go through
            ' TransferEqMrAssociation.
            TransferEqMrAssociation(lAssociatedCpTransferObject)
        Next
        For Each lAssociatedEqTransferObject As EqTransferObject In AssociatedEquipments
            TransferEqEqAssociation(lAssociatedEqTransferObject)
        Next
        For Each lAssociatedEqTpTransferObject As EqTpTransferObject In AssociatedEquipmentTypes
            TransferEqEqTpAssociation(lAssociatedEqTpTransferObject)
        Next
        For Each lTuple In AssociatedInterventions
            ' Handles only interventions that name an ST or an MT; each tuple already holds the
            ' matching child transfer objects.
            TransferEqIntAssociationWithSampleType(lTuple)
        Next

        ' Constants have no child transfer objects; their CT values are copied unchanged from the
        ' source rows.
        TransferEqCtAssociations()
        ' Picks up the interventions that name neither ST nor MT, which never get a tuple in
        ' AssociatedInterventions.
        TransferEqIntAssociationsWithoutSampleType()

    End Sub

    Protected Overrides Sub TransferRelatedData()
        ' The only related data for this entity is its category row.
        TransferEqCategories()
    End Sub

    ''' <summary>
    ''' Filters the source access rights by both EQ and VERSION of the given entity. When no row
    ''' matches, EventDetails becomes an empty array rather than Nothing, since the list starts
    ''' empty.
    ''' </summary>
    Protected Overrides Sub GetAccessRights(aSourceEntity As RndvEq)
        Dim lCustomKeyValuePairList As New List(Of CustomKeyValuePair(Of String, Object))
        Dim lFilteredEquipmentAccessRights = SourceUnitOfWork.EquipmentAccessRights.Read.Where(Function(x) x.EQ = aSourceEntity.EQ AndAlso x.VERSION = aSourceEntity.VERSION)
        If lFilteredEquipmentAccessRights IsNot Nothing AndAlso lFilteredEquipmentAccessRights.Count > 0 Then
            lCustomKeyValuePairList = GetAccessRightsFromList(lFilteredEquipmentAccessRights)
        End If
        EventDetails = lCustomKeyValuePairList.ToArray()
    End Sub

    ''' <summary>
    ''' The argument must be an EqTransferObject; any other type throws InvalidCastException, and
    ''' Nothing fails when NewTargetObjectToTransfer is read.
    ''' </summary>
    Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
        NewTargetObjectToTransfer = CType(aTransferObject, EqTransferObject).NewTargetObjectToTransfer
    End Sub

    ''' <summary>
    ''' The shallow copy still carries LC and LC_VERSION across, but no lookup or check runs for
    ''' them.
    ''' </summary>
    Protected Overrides Sub OperationalLifecycleExists()
        'Equipment does not reference to OperationalLifecycle entities via LC and LC_VERSION
        Return
    End Sub

    ''' <summary>
    ''' GetReferencedLocation throws SynchronizationException when the source LO points at a missing
    ''' row, so the failure surfaces here, before anything is written.
    ''' </summary>
    Protected Overrides Function GetReferencedData() As List(Of ITransferObject)
        GetReferencedLocation()

        If ReferencedLocation IsNot Nothing Then ReferencedData.Add(ReferencedLocation)

        Return ReferencedData
    End Function

    ''' <summary>
    ''' CheckIfModified comes from the base. When it returns False, NewTargetObjectToTransfer keeps
    ''' its current values and the status is not resolved again.
    ''' </summary>
    Protected Overrides Sub UpdateTargetObject()
        Dim lIsModified = CheckIfModified()
        If lIsModified Then
            CopySourceObjectToNewTargetObject()
        End If
    End Sub

    ''' <summary>
    ''' Base behaviour runs first, then the language entities of the source row are copied onto the
    ''' newly created destination.
    ''' </summary>
    Protected Overrides Sub AfterObjectIsCreated(aDestinationObject As RndvEq)
        MyBase.AfterObjectIsCreated(aDestinationObject)
        TransferLanguageEntities(ObjectFromSourceDB, aDestinationObject)
    End Sub

    ''' <summary>
    ''' Mirrors AfterObjectIsCreated, but updates the existing language entities instead of creating
    ''' them.
    ''' </summary>
    Protected Overrides Sub AfterObjectIsUpdated(aDestinationObject As RndvEq)
        MyBase.AfterObjectIsUpdated(aDestinationObject)
        UpdateLanguageEntities(ObjectFromSourceDB, aDestinationObject)
    End Sub

    ''' <summary>
    ''' Leaves ReferencedLocation unchanged when there is no source object or its LO is Nothing.
    ''' Otherwise the LO value must match a row in the source location repository. For example, if
    ''' LO holds 7 and no location has LO 7, the error is logged and a SynchronizationException
    ''' stops the transfer.
    ''' </summary>
    Private Sub GetReferencedLocation()
        If ObjectFromSourceDB IsNot Nothing AndAlso ObjectFromSourceDB.LO IsNot Nothing Then
            Dim lLo = SourceUnitOfWork.LocationRepository.Read.Where(Function(x) x.LO = ObjectFromSourceDB.LO.Value).FirstOrDefault()
            If lLo IsNot Nothing Then
                ' The location child is built without StatusModifierApi, since the
                ' LoTransferObject constructor used here takes none.
                ReferencedLocation = New LoTransferObject(lLo, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer)
            Else
                Logger.Instance.ErrorFormat("The referenced location with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.LO, SourceSyncObjectDTO.GetIdentityInformation())
                Throw New SynchronizationException("The referenced location with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.LO.ToString(), SourceSyncObjectDTO.GetIdentityInformation())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates one AuTransferObject for each distinct attribute definition, not one per link row.
    ''' </summary>
    Private Sub GetAssociatedAttributes()

        Dim lRndvAu = GetSetOfAssociatedRndvAu()

        For Each lAttributeDefinition In lRndvAu
            AssociatedAttributes.Add(New AuTransferObject(lAttributeDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
        Next
    End Sub


    ''' <summary>
    ''' AttributeDefinitionComparer decides what counts as a duplicate. For example, two RndvEqAu
    ''' rows with AUSEQ 1 and 2 for the same AU and AU_VERSION yield one definition and so one
    ''' child. TransferEqAuAssociation later still writes both link rows.
    ''' </summary>
    Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)

        Dim lRndvAu = New HashSet(Of RndvAu)(New AttributeDefinitionComparer())
        For Each lRndvEqAu In ObjectFromSourceDB.RndvEqAu
            Dim lAttributeDefinition = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvEqAu.AU, lRndvEqAu.AU_VERSION)
            lRndvAu.Add(lAttributeDefinition)
        Next

        Return lRndvAu

    End Function

    ''' <summary>
    ''' Creates one CpTransferObject for each distinct component found through the RndvEqMr rows.
    ''' </summary>
    Private Sub GetAssociatedComponents()

        Dim lRndvCp = GetSetOfAssociatedRndvCp()

        For Each lComponentDefinition In lRndvCp
            AssociatedComponents.Add(New CpTransferObject(lComponentDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
        Next

    End Sub


    ''' <summary>
    ''' Components are looked up by CP alone, without a version, and deduplicated by
    ''' ComponentDefinitionComparer.
    ''' </summary>
    Private Function GetSetOfAssociatedRndvCp() As HashSet(Of RndvCp)

        Dim lRndvCp = New HashSet(Of RndvCp)(New ComponentDefinitionComparer())
        For Each lRndvEqMr In ObjectFromSourceDB.RndvEqMr
            Dim lComponentDefinition = SyncCommon.GetComponentByAssocId(SourceUnitOfWork, lRndvEqMr.CP)
            lRndvCp.Add(lComponentDefinition)
        Next

        Return lRndvCp

    End Function

    ''' <summary>
    ''' Each child is itself an EqTransferObject, built through the entity constructor.
    ''' </summary>
    Private Sub GetAssociatedEquipments()

        Dim lRndvEq = GetSetOfAssociatedRndvEq()

        For Each lEquipmentDefinition In lRndvEq
            AssociatedEquipments.Add(New EqTransferObject(lEquipmentDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
        Next

    End Sub


    ''' <summary>
    ''' Children are looked up by EQ_CHILD together with EQ_CHILD_VERSION and deduplicated by
    ''' EquipmentDefinitionComparer.
    ''' </summary>
    Private Function GetSetOfAssociatedRndvEq() As HashSet(Of RndvEq)

        Dim lRndvEq = New HashSet(Of RndvEq)(New EquipmentDefinitionComparer())
        For Each lRndvEqEq In ObjectFromSourceDB.RndvEqEq
            Dim lEquipmentDefinition = SyncCommon.GetEquipmentByAssocIdAndVersion(SourceUnitOfWork, lRndvEqEq.EQ_CHILD, lRndvEqEq.EQ_CHILD_VERSION)
            lRndvEq.Add(lEquipmentDefinition)
        Next

        Return lRndvEq

    End Function

    ''' <summary>
    ''' Creates one EqTpTransferObject for each distinct equipment type found through the RndvEqEqTp
    ''' rows.
    ''' </summary>
    Private Sub GetAssociatedEquipmentTypes()

        Dim lRndvEqTp = GetSetOfAssociatedRndvEqTp()

        For Each lEquipmentTypeDefinition In lRndvEqTp
            AssociatedEquipmentTypes.Add(New EqTpTransferObject(lEquipmentTypeDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
        Next

    End Sub


    ''' <summary>
    ''' Equipment types are looked up by EQ_TP only and deduplicated by
    ''' EquipmentTypeDefinitionComparer.
    ''' </summary>
    Private Function GetSetOfAssociatedRndvEqTp() As HashSet(Of RndvEqTp)

        Dim lRndvEqTp = New HashSet(Of RndvEqTp)(New EquipmentTypeDefinitionComparer())
        For Each lRndvEqEqTp In ObjectFromSourceDB.RndvEqEqTp
            Dim lEquipmentTypeDefinition = SyncCommon.GetEquipmentTypeByAssocId(SourceUnitOfWork, lRndvEqEqTp.EQ_TP)
            lRndvEqTp.Add(lEquipmentTypeDefinition)
        Next

        Return lRndvEqTp

    End Function

    ''' <summary>
    ''' Reads interventions from the source repository, filtered by the current EQ and VERSION,
    ''' instead of from the RndvEqInt navigation collection. ToList materialises them before the
    ''' loop.
    ''' </summary>
    Private Sub GetAssociatedInterventions()

        Dim lRndvEqInt = SourceUnitOfWork.EquipmentInterventions.Read.Where(Function(x) x.EQ = ObjectFromSourceDB.EQ AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList()

        For Each lEquipmentIntervention In lRndvEqInt
            ' Interventions naming a sample type, a method or both get a tuple here; the tuple item
            ' for one that is not named stays Nothing. Those naming neither are created by
            ' TransferEqIntAssociationsWithoutSampleType.
            If lEquipmentIntervention.ST IsNot Nothing OrElse lEquipmentIntervention.MT IsNot Nothing Then
                Dim lAssociatedEqIntStTransferObject As StTransferObject = Nothing
                Dim lAssociatedEqIntMtTransferObject As MtTransferObject = Nothing

                If lEquipmentIntervention.ST IsNot Nothing Then
                    ' ST.Value is safe here because of the check above; ST_VERSION is passed on as
                    ' stored.
                    Dim lSampleTypeDefinition = SyncCommon.GetSampleTypeByAssocIdAndVersion(SourceUnitOfWork, lEquipmentIntervention.ST.Value, lEquipmentIntervention.ST_VERSION)
                    lAssociatedEqIntStTransferObject = New StTransferObject(lSampleTypeDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)

                    'Add a reference of the related sample type to the associated sample types if it is not part of them yet
                    If Not AssociatedSampleTypes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAssociatedEqIntStTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAssociatedEqIntStTransferObject.ObjectFromSourceDB.VERSION) Then
                        AssociatedSampleTypes.Add(lAssociatedEqIntStTransferObject)
                    Else
                        ' On a match, the freshly built StTransferObject is dropped and the stored
                        ' instance is reused. For example, two interventions naming the same
                        ' sample type short description and version end up sharing one
                        ' StTransferObject and so one target key.
                        lAssociatedEqIntStTransferObject = AssociatedSampleTypes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAssociatedEqIntStTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAssociatedEqIntStTransferObject.ObjectFromSourceDB.VERSION).First()
                    End If
                End If

                If lEquipmentIntervention.MT IsNot Nothing Then
                    ' MT.Value is guarded by the check above, as with ST.
                    Dim lMethodDefinition = SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, lEquipmentIntervention.MT.Value, lEquipmentIntervention.MT_VERSION)
                    lAssociatedEqIntMtTransferObject = New MtTransferObject(lMethodDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)

                    'Add a reference of the related method to the associated methods if it is not part of them yet
                    If Not AssociatedMethods.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAssociatedEqIntMtTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAssociatedEqIntMtTransferObject.ObjectFromSourceDB.VERSION) Then
                        AssociatedMethods.Add(lAssociatedEqIntMtTransferObject)
                    Else
                        ' Reuses the stored MtTransferObject, so every tuple that names the same
                        ' method and version points at a single instance.
                        lAssociatedEqIntMtTransferObject = AssociatedMethods.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAssociatedEqIntMtTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAssociatedEqIntMtTransferObject.ObjectFromSourceDB.VERSION).First()
                    End If
                End If

                ' When only one of ST and MT is named, the other tuple item stays Nothing.
                AssociatedInterventions.Add(New Tuple(Of StTransferObject, MtTransferObject, RndvEqInt)(lAssociatedEqIntStTransferObject, lAssociatedEqIntMtTransferObject, lEquipmentIntervention))
            End If

        Next

    End Sub

    ''' <summary>
    ''' Picks the source RndvEqAu rows for this AU that belong to the current EQ and VERSION. Each
    ''' row missing from the target is recreated under the target EQ, VERSION and AU, keeping its
    ''' AUSEQ and VALUE.
    ''' </summary>
    Private Sub TransferEqAuAssociation(aAssociatedAuTransferObject As AuTransferObject)

        Dim lAssociatedAttributes = ObjectFromSourceDB.RndvEqAu.Where(Function(x) x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU AndAlso x.EQ = ObjectFromSourceDB.EQ AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList()
        If lAssociatedAttributes IsNot Nothing AndAlso lAssociatedAttributes.Count > 0 Then
            For Each lAu In lAssociatedAttributes
                ' An AU_VERSION of -1 stays -1; any other value is replaced by the target
                ' attribute's VERSION. For example, a source value of 3 with a target attribute at
                ' version 5 becomes 5. IIf evaluates both branches, so the child's
                ' NewTargetObjectToTransfer must exist even when the value is -1.
                Dim lAuVersion = CType(IIf(lAu.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), Decimal)
                ' The match uses target EQ, target AU and AUSEQ, not VERSION.
                Dim lTargetEqAu = TargetUnitOfWork.EquipmentAttributesRepository.ReadLocal.FirstOrDefault(Function(x) x.EQ = NewTargetObjectToTransfer.EQ AndAlso x.AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU AndAlso x.AUSEQ = lAu.AUSEQ)

                If lTargetEqAu Is Nothing Then
                    Dim newRndvEqAu = New RndvEqAu With
                    {
                        .EQ = NewTargetObjectToTransfer.EQ,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                        .AU_VERSION = lAuVersion,
                        .AUSEQ = lAu.AUSEQ,
                        .VALUE = lAu.VALUE
                    }
                    TargetUnitOfWork.EquipmentAttributesRepository.Create(newRndvEqAu)
                    ' Runs after Create, so the language entities are attached to the new link
                    ' row.
                    TransferLanguageEntities(lAu, newRndvEqAu)
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the detection and determination limits and the UNIT for each matching source RndvEqMr
    ''' row. The target match is on EQ and CP only, and no language entities are copied for these
    ''' rows.
    ''' </summary>
    Private Sub TransferEqMrAssociation(aAssociatedCpTransferObject As CpTransferObject)
        Dim lAssociatedComponents = ObjectFromSourceDB.RndvEqMr.Where(Function(x) x.CP = aAssociatedCpTransferObject.ObjectFromSourceDB.CP AndAlso x.EQ = ObjectFromSourceDB.EQ AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList()
        If lAssociatedComponents IsNot Nothing AndAlso lAssociatedComponents.Count > 0 Then
            For Each lCp In lAssociatedComponents
                Dim lTargetEqMr = TargetUnitOfWork.EquipmentMeasurementRanges.ReadLocal.FirstOrDefault(Function(x) x.EQ = NewTargetObjectToTransfer.EQ AndAlso x.CP = aAssociatedCpTransferObject.NewTargetObjectToTransfer.CP)

                If lTargetEqMr Is Nothing Then
                    Dim newRndvEqMr = New RndvEqMr With
                    {
                        .EQ = NewTargetObjectToTransfer.EQ,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .L_DETECTION_LIMIT = lCp.L_DETECTION_LIMIT,
                        .L_DETERM_LIMIT = lCp.L_DETERM_LIMIT,
                        .H_DETECTION_LIMIT = lCp.H_DETECTION_LIMIT,
                        .H_DETERM_LIMIT = lCp.H_DETERM_LIMIT,
                        .UNIT = lCp.UNIT,
                        .CP = aAssociatedCpTransferObject.NewTargetObjectToTransfer.CP
                         }
                    TargetUnitOfWork.EquipmentMeasurementRanges.Create(newRndvEqMr)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Links are matched on the child's source EQ, then written with the child's target EQ.
    ''' </summary>
    Private Sub TransferEqEqAssociation(aAssociatedEqTransferObject As EqTransferObject)

        Dim lAssociatedEquipments = ObjectFromSourceDB.RndvEqEq.Where(Function(x) x.EQ_CHILD = aAssociatedEqTransferObject.ObjectFromSourceDB.EQ AndAlso x.EQ = ObjectFromSourceDB.EQ AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList()
        If lAssociatedEquipments IsNot Nothing AndAlso lAssociatedEquipments.Count > 0 Then
            For Each lEq In lAssociatedEquipments
                ' EQ_CHILD_VERSION.Value throws when the column is Nothing. A -1 stays -1; any
                ' other value becomes the child's target VERSION. IIf reads the child's
                ' NewTargetObjectToTransfer in both cases.
                Dim lEqEqChildVersion = CType(IIf(lEq.EQ_CHILD_VERSION.Value = -1, -1, aAssociatedEqTransferObject.NewTargetObjectToTransfer.VERSION), Decimal)
                ' The match is on EQ and EQ_CHILD only; the child version is not part of it.
                Dim lTargetEqEq = TargetUnitOfWork.EquipmentEquipmentsRepository.ReadLocal.FirstOrDefault(Function(x) x.EQ = NewTargetObjectToTransfer.EQ AndAlso x.EQ_CHILD = aAssociatedEqTransferObject.NewTargetObjectToTransfer.EQ)

                If lTargetEqEq Is Nothing Then
                    Dim newRndvEqEq = New RndvEqEq With
                    {
                        .EQ = NewTargetObjectToTransfer.EQ,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .EQ_CHILD = aAssociatedEqTransferObject.NewTargetObjectToTransfer.EQ,
                        .EQ_CHILD_VERSION = lEqEqChildVersion
                         }
                    TargetUnitOfWork.EquipmentEquipmentsRepository.Create(newRndvEqEq)
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Unlike the other link checks, this match includes VERSION as well as EQ and EQ_TP. SEQ is
    ''' copied from the source row.
    ''' </summary>
    Private Sub TransferEqEqTpAssociation(aAssociatedEqTpTransferObject As EqTpTransferObject)

        Dim lAssociatedEquipmentTypes = ObjectFromSourceDB.RndvEqEqTp.Where(Function(x) x.EQ_TP = aAssociatedEqTpTransferObject.ObjectFromSourceDB.EQ_TP AndAlso x.EQ = ObjectFromSourceDB.EQ AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList()
        If lAssociatedEquipmentTypes IsNot Nothing AndAlso lAssociatedEquipmentTypes.Count > 0 Then
            For Each lEqTp In lAssociatedEquipmentTypes
                Dim lTargetEqEqTp = TargetUnitOfWork.EquipmentEquipmentTypes.ReadLocal.FirstOrDefault(Function(x) x.EQ = NewTargetObjectToTransfer.EQ AndAlso x.VERSION = NewTargetObjectToTransfer.VERSION AndAlso x.EQ_TP = aAssociatedEqTpTransferObject.NewTargetObjectToTransfer.EQ_TP)

                If lTargetEqEqTp Is Nothing Then
                    Dim newRndvEqEqTp = New RndvEqEqTp With
                    {
                        .EQ = NewTargetObjectToTransfer.EQ,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .EQ_TP = aAssociatedEqTpTransferObject.NewTargetObjectToTransfer.EQ_TP,
                        .SEQ = lEqTp.SEQ
                         }
                    TargetUnitOfWork.EquipmentEquipmentTypes.Create(newRndvEqEqTp)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Queries the target through Read rather than ReadLocal and creates the category only if it is
    ''' absent. An existing category keeps its DESCRIPTION. The source row must have an RndvEqCat,
    ''' or reading CATEGORY throws NullReferenceException.
    ''' </summary>
    Private Sub TransferEqCategories()
        Dim lEqCategory = TargetUnitOfWork.EquipmentCategories.Read.FirstOrDefault(Function(x) x.CATEGORY = ObjectFromSourceDB.RndvEqCat.CATEGORY)
        If lEqCategory Is Nothing Then
            Dim newRndvEqCategory As New RndvEqCat
            newRndvEqCategory.CATEGORY = ObjectFromSourceDB.RndvEqCat.CATEGORY
            newRndvEqCategory.DESCRIPTION = ObjectFromSourceDB.RndvEqCat.DESCRIPTION
            TargetUnitOfWork.EquipmentCategories.Create(newRndvEqCategory)
        End If
    End Sub


    ''' <summary>
    ''' CT is copied unchanged because no transfer object maps it, so the target must accept the
    ''' same CT key. Each new row also gets its language entities.
    ''' </summary>
    Private Sub TransferEqCtAssociations()
        Dim lAssociatedConstants = ObjectFromSourceDB.RndvEqCt.Where(Function(x) x.EQ = ObjectFromSourceDB.EQ AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList()
        If lAssociatedConstants IsNot Nothing AndAlso lAssociatedConstants.Count > 0 Then
            For Each lRndvEqCt In lAssociatedConstants

                ' The match is on EQ and CT only, not SEQ or VERSION.
                Dim lTargetRndvEqCt As RndvEqCt = TargetUnitOfWork.EquipmentConstants.ReadLocal.FirstOrDefault(Function(x) x.EQ = NewTargetObjectToTransfer.EQ AndAlso x.CT = lRndvEqCt.CT)

                If lTargetRndvEqCt Is Nothing Then

                    Dim newRndvEqCt As New RndvEqCt With
                        {
                            .EQ = NewTargetObjectToTransfer.EQ,
                            .VERSION = NewTargetObjectToTransfer.VERSION,
                            .SEQ = lRndvEqCt.SEQ,
                            .CT = lRndvEqCt.CT,
                            .MANUALLY_ENTERED = lRndvEqCt.MANUALLY_ENTERED,
                            .VALUE_S = lRndvEqCt.VALUE_S,
                            .VALUE_F = lRndvEqCt.VALUE_F,
                            .FORMAT = lRndvEqCt.FORMAT,
                            .UNIT = lRndvEqCt.UNIT,
                            .SC = lRndvEqCt.SC,
                            .PG = lRndvEqCt.PG,
                            .PGNODE = lRndvEqCt.PGNODE,
                            .PA = lRndvEqCt.PA,
                            .PANODE = lRndvEqCt.PANODE,
                            .ME = lRndvEqCt.ME,
                            .MENODE = lRndvEqCt.MENODE
                        }

                    TargetUnitOfWork.EquipmentConstants.Create(newRndvEqCt)

                    'We need to transfer the language entites as well
                    TransferLanguageEntities(lRndvEqCt, newRndvEqCt)
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Starts from a full copy of the source intervention, then replaces the EQ and VERSION keys,
    ''' and the ST and MT keys where a child exists. A tuple item is Nothing only when the row's ST
    ''' or MT is Nothing, so the copied value stays Nothing in that case.
    ''' </summary>
    Private Sub TransferEqIntAssociationWithSampleType(aTuple As Tuple(Of StTransferObject, MtTransferObject, RndvEqInt))

        ' Interventions are matched by target EQ and INTERVENTION.
        Dim lTargetEqInt = TargetUnitOfWork.EquipmentInterventions.ReadLocal.FirstOrDefault(Function(x) x.EQ = NewTargetObjectToTransfer.EQ AndAlso x.INTERVENTION = aTuple.Item3.INTERVENTION)

        If lTargetEqInt Is Nothing Then

            Dim newEqInt = GetShallowCopyRndvEqInt(aTuple.Item3)

            newEqInt.EQ = NewTargetObjectToTransfer.EQ
            newEqInt.VERSION = NewTargetObjectToTransfer.VERSION

            If aTuple.Item1 IsNot Nothing Then
                newEqInt.ST = aTuple.Item1.NewTargetObjectToTransfer.ST
                ' ST_VERSION.Value throws if ST is set but ST_VERSION is Nothing. A -1 stays -1;
                ' any other value becomes the sample type's target VERSION.
                newEqInt.ST_VERSION = CType(IIf(aTuple.Item3.ST_VERSION.Value = -1, -1, aTuple.Item1.NewTargetObjectToTransfer.VERSION), Decimal)
            End If
            If aTuple.Item2 IsNot Nothing Then
                newEqInt.MT = aTuple.Item2.NewTargetObjectToTransfer.MT
                ' Same rule as for ST: a -1 is kept, anything else becomes the method's target
                ' VERSION.
                newEqInt.MT_VERSION = CType(IIf(aTuple.Item3.MT_VERSION.Value = -1, -1, aTuple.Item2.NewTargetObjectToTransfer.VERSION), Decimal)
            End If

            TargetUnitOfWork.EquipmentInterventions.Create(newEqInt)

            'We need to transfer the language entites as well
            TransferLanguageEntities(aTuple.Item3, newEqInt)

        End If
    End Sub

    ''' <summary>
    ''' Walks the RndvEqInt navigation collection, but creates rows only for interventions with
    ''' neither ST nor MT. Rows naming either one are skipped here, because the tuple pass has
    ''' already handled them.
    ''' </summary>
    Private Sub TransferEqIntAssociationsWithoutSampleType()
        Dim lAssociatedInterventions = ObjectFromSourceDB.RndvEqInt.Where(Function(x) x.EQ = ObjectFromSourceDB.EQ AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList()
        If lAssociatedInterventions IsNot Nothing AndAlso lAssociatedInterventions.Count > 0 Then
            For Each lEqInt In lAssociatedInterventions

                Dim lTargetEqInt = TargetUnitOfWork.EquipmentInterventions.ReadLocal.FirstOrDefault(Function(x) x.EQ = NewTargetObjectToTransfer.EQ AndAlso x.INTERVENTION = lEqInt.INTERVENTION)

                If lTargetEqInt Is Nothing Then
                    ' All other values, SOP and SOP_VERSION included, stay as copied from the
                    ' source.
                    If lEqInt.ST Is Nothing AndAlso lEqInt.MT Is Nothing Then
                        Dim newEqInt = GetShallowCopyRndvEqInt(lEqInt)

                        newEqInt.EQ = NewTargetObjectToTransfer.EQ
                        newEqInt.VERSION = NewTargetObjectToTransfer.VERSION

                        TargetUnitOfWork.EquipmentInterventions.Create(newEqInt)

                        'We need to transfer the language entites as well
                        TransferLanguageEntities(lEqInt, newEqInt)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Copies every column, including the source EQ, VERSION, ST and MT. Callers must overwrite the
    ''' keys that differ in the target before calling Create.
    ''' </summary>
    Private Function GetShallowCopyRndvEqInt(aRndvEqInt As RndvEqInt) As RndvEqInt
        Return New RndvEqInt With
                        {
                            .EQ = aRndvEqInt.EQ,
                            .VERSION = aRndvEqInt.VERSION,
                            .INTERVENTION = aRndvEqInt.INTERVENTION,
                            .SEQ = aRndvEqInt.SEQ,
                            .DESCRIPTION = aRndvEqInt.DESCRIPTION,
                            .SOP = aRndvEqInt.SOP,
                            .SOP_VERSION = aRndvEqInt.SOP_VERSION,
                            .ST = aRndvEqInt.ST,
                            .ST_VERSION = aRndvEqInt.ST_VERSION,
                            .MT = aRndvEqInt.MT,
                            .MT_VERSION = aRndvEqInt.MT_VERSION,
                            .CAL_VAL = aRndvEqInt.CAL_VAL,
                            .CAL_COST = aRndvEqInt.CAL_COST,
                            .CAL_TIME_UNIT = aRndvEqInt.CAL_TIME_UNIT,
                            .CAL_TIME_VAL = aRndvEqInt.CAL_TIME_VAL,
                            .FREQ_TP = aRndvEqInt.FREQ_TP,
                            .FREQ_VAL = aRndvEqInt.FREQ_VAL,
                            .FREQ_UNIT = aRndvEqInt.FREQ_UNIT,
                            .INVERT_FREQ = aRndvEqInt.INVERT_FREQ,
                            .SUSPEND = aRndvEqInt.SUSPEND,
                            .GRACE_UNIT = aRndvEqInt.GRACE_UNIT,
                            .GRACE_VAL = aRndvEqInt.GRACE_VAL,
                            .SC = aRndvEqInt.SC,
                            .PG = aRndvEqInt.PG,
                            .PGNODE = aRndvEqInt.PGNODE,
                            .PA = aRndvEqInt.PA,
                            .PANODE = aRndvEqInt.PANODE,
                            .ME = aRndvEqInt.ME,
                            .MENODE = aRndvEqInt.MENODE,
                            .UPFRONT_VAL = aRndvEqInt.UPFRONT_VAL,
                            .UPFRONT_UNIT = aRndvEqInt.UPFRONT_UNIT,
                            .SEVERITY = aRndvEqInt.SEVERITY,
                            .WARN_UPFRONT = aRndvEqInt.WARN_UPFRONT,
                            .WARN_GRACE = aRndvEqInt.WARN_GRACE,
                            .CUSTOM_FUNCTION_NAME = aRndvEqInt.CUSTOM_FUNCTION_NAME
                            }
    End Function


    ''' <summary>
    ''' When ObjectFromTargetDB is Nothing, the target has no matching record yet and there is
    ''' nothing to delete. ToList takes a snapshot first, so the deletes do not change the
    ''' collection being enumerated.
    ''' </summary>
    Private Sub RemoveEqAuAssociationsFromTarget()

        If ObjectFromTargetDB IsNot Nothing Then
            ' The filter uses EQ only, so rows for every VERSION of the target record are removed.
            Dim associatedRndvEqAu = ObjectFromTargetDB.RndvEqAu.Where(Function(x) x.EQ = ObjectFromTargetDB.EQ).ToList()
            If associatedRndvEqAu IsNot Nothing AndAlso associatedRndvEqAu.Count > 0 Then
                For Each lRndvEqAu In associatedRndvEqAu
                    TargetUnitOfWork.EquipmentAttributesRepository.Delete(lRndvEqAu)
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as the attribute removal: a snapshot by EQ, then one delete per row.
    ''' </summary>
    Private Sub RemoveEqEqTpAssociationsFromTarget()

        If ObjectFromTargetDB IsNot Nothing Then
            Dim associatedRndvEqEqTp = ObjectFromTargetDB.RndvEqEqTp.Where(Function(x) x.EQ = ObjectFromTargetDB.EQ).ToList()
            If associatedRndvEqEqTp IsNot Nothing AndAlso associatedRndvEqEqTp.Count > 0 Then
                For Each lRndvEqEqTp In associatedRndvEqEqTp
                    TargetUnitOfWork.EquipmentEquipmentTypes.Delete(lRndvEqEqTp)
                Next
            End If
        End If
    End Sub

    Private Sub RemoveEqCtAssociationsFromTarget()

        If ObjectFromTargetDB IsNot Nothing Then
            Dim associatedRndvEqCt = ObjectFromTargetDB.RndvEqCt.Where(Function(x) x.EQ = ObjectFromTargetDB.EQ).ToList()
            If associatedRndvEqCt IsNot Nothing AndAlso associatedRndvEqCt.Count > 0 Then
                For Each lRndvEqCt In associatedRndvEqCt
                    ' The language entities go first, while the constant row they hang off still
                    ' exists.
                    DeleteLanguageEntities(lRndvEqCt)
                    TargetUnitOfWork.EquipmentConstants.Delete(lRndvEqCt)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes every RndvEqMr row of the target record, whatever its CP.
    ''' </summary>
    Private Sub RemoveEqMrAssociationsFromTarget()

        If ObjectFromTargetDB IsNot Nothing Then
            Dim associatedRndvEqMr = ObjectFromTargetDB.RndvEqMr.Where(Function(x) x.EQ = ObjectFromTargetDB.EQ).ToList()
            If associatedRndvEqMr IsNot Nothing AndAlso associatedRndvEqMr.Count > 0 Then
                For Each lRndvEqMr In associatedRndvEqMr
                    TargetUnitOfWork.EquipmentMeasurementRanges.Delete(lRndvEqMr)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only rows where the target record is the parent EQ are removed; rows naming it as EQ_CHILD
    ''' are left in place.
    ''' </summary>
    Private Sub RemoveEqEqAssociationsFromTarget()

        If ObjectFromTargetDB IsNot Nothing Then
            Dim associatedRndvEqEq = ObjectFromTargetDB.RndvEqEq.Where(Function(x) x.EQ = ObjectFromTargetDB.EQ).ToList()
            If associatedRndvEqEq IsNot Nothing AndAlso associatedRndvEqEq.Count > 0 Then
                For Each lRndvEqEq In associatedRndvEqEq
                    TargetUnitOfWork.EquipmentEquipmentsRepository.Delete(lRndvEqEq)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes every intervention row of the target record, including those linked to an ST or MT.
    ''' </summary>
    Private Sub RemoveEqIntAssociationsFromTarget()

        If ObjectFromTargetDB IsNot Nothing Then
            Dim associatedRndvEqInt = ObjectFromTargetDB.RndvEqInt.Where(Function(x) x.EQ = ObjectFromTargetDB.EQ).ToList()
            If associatedRndvEqInt IsNot Nothing AndAlso associatedRndvEqInt.Count > 0 Then
                For Each lRndvEqInt In associatedRndvEqInt
                    TargetUnitOfWork.EquipmentInterventions.Delete(lRndvEqInt)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overwrites the target's scalar columns from source. EQ, VERSION, SHORT_DESC, LC, LC_VERSION
    ''' and TRANSFERRED keep their target values.
    ''' </summary>
    Private Sub CopySourceObjectToNewTargetObject()

        ' SS is mapped through SyncCommon.ResolveTargetStatus instead of being copied, so the
        ' target receives its own matching status.
        Dim lTargetSs = SyncCommon.ResolveTargetStatus(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SS)

        NewTargetObjectToTransfer.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION
        NewTargetObjectToTransfer.EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM
        NewTargetObjectToTransfer.EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL
        NewTargetObjectToTransfer.SERIAL_NO = ObjectFromSourceDB.SERIAL_NO
        NewTargetObjectToTransfer.SUPPLIER = ObjectFromSourceDB.SUPPLIER
        ' Clears LO when there is no referenced location, so dropping LO in the source also drops
        ' it in the target.
        If ReferencedLocation IsNot Nothing Then NewTargetObjectToTransfer.LO = CType(ReferencedLocation, LoTransferObject).NewTargetObjectToTransfer.LO Else NewTargetObjectToTransfer.LO = Nothing
        NewTargetObjectToTransfer.INVEST_COST = ObjectFromSourceDB.INVEST_COST
        NewTargetObjectToTransfer.INVEST_UNIT = ObjectFromSourceDB.INVEST_UNIT
        NewTargetObjectToTransfer.USAGE_COST = ObjectFromSourceDB.USAGE_COST
        NewTargetObjectToTransfer.USAGE_UNIT = ObjectFromSourceDB.USAGE_UNIT
        NewTargetObjectToTransfer.INSTALL_DATE = ObjectFromSourceDB.INSTALL_DATE
        NewTargetObjectToTransfer.IN_SERVICE_DATE = ObjectFromSourceDB.IN_SERVICE_DATE
        NewTargetObjectToTransfer.ACCESSORIES = ObjectFromSourceDB.ACCESSORIES
        NewTargetObjectToTransfer.OPERATION = ObjectFromSourceDB.OPERATION
        NewTargetObjectToTransfer.OPERATION_DOC = ObjectFromSourceDB.OPERATION_DOC
        NewTargetObjectToTransfer.OPERATION_DOC_VERSION = ObjectFromSourceDB.OPERATION_DOC_VERSION
        NewTargetObjectToTransfer.USAGE = ObjectFromSourceDB.USAGE
        NewTargetObjectToTransfer.USAGE_DOC = ObjectFromSourceDB.USAGE_DOC
        NewTargetObjectToTransfer.USAGE_DOC_VERSION = ObjectFromSourceDB.USAGE_DOC_VERSION
        NewTargetObjectToTransfer.EQ_CLASS = ObjectFromSourceDB.EQ_CLASS
        NewTargetObjectToTransfer.EQ_COMPONENT = ObjectFromSourceDB.EQ_COMPONENT
        NewTargetObjectToTransfer.KEEP_CTOLD = ObjectFromSourceDB.KEEP_CTOLD
        NewTargetObjectToTransfer.KEEP_CTOLD_UNIT = ObjectFromSourceDB.KEEP_CTOLD_UNIT
        NewTargetObjectToTransfer.IS_TEMPLATE = ObjectFromSourceDB.IS_TEMPLATE
        NewTargetObjectToTransfer.LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT
        NewTargetObjectToTransfer.LOG_HS = ObjectFromSourceDB.LOG_HS
        NewTargetObjectToTransfer.ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY
        NewTargetObjectToTransfer.ACTIVE = ObjectFromSourceDB.ACTIVE
        NewTargetObjectToTransfer.WARN_LEVEL = ObjectFromSourceDB.WARN_LEVEL
        ' Uses the SS of the status resolved above, not the source value.
        NewTargetObjectToTransfer.SS = lTargetSs.SS
        NewTargetObjectToTransfer.CATEGORY = ObjectFromSourceDB.CATEGORY
        NewTargetObjectToTransfer.LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED
    End Sub
End Class
End Namespace
