' Synchronizes one request type, meaning an RndvRt row and its version, from a source unit of work
' to a target one, building on the generic versioned transfer base class through its overrides.
' GetAssociatedTransferObjects first builds transfer objects for every attribute, info profile,
' sample type, child request type, location and location type that the source row points to. It
' also records tuples that tie per-association attribute values to their parent and attribute
' objects. TransferAssociations then recreates each association row in the target, taking target
' keys and versions from the NewTargetObjectToTransfer of this object and of the associated ones,
' and it refuses to run before the collection step. The other overrides check the context and
' life-cycle prerequisites, skip a source version the target already has, clear or keep scheduling
' counters, and copy the request type class row.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces
Imports RnD.BusinessLayer.Interfaces

Namespace TransferObjects
    ''' <summary>
    ''' Works on three RndvRt values inherited from the base class: the source row
    ''' (ObjectFromSourceDB), any existing target row (ObjectFromTargetDB) and the row being written
    ''' (NewTargetObjectToTransfer). GetAssociatedTransferObjects fills the Associated* lists below
    ''' once, and TransferAssociations later walks them.
    ''' </summary>
    Public Class RtTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvRt, RndvRtHs)

        ''' <summary>
        ''' Set to True only at the end of GetAssociatedTransferObjects. TransferAssociations throws
        ''' while it is False, because the lists it walks would still be empty and no association
        ''' rows would be written.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean
        ''' <summary>
        ''' Holds the direct request type attributes first. It then gains every attribute that is
        ''' reached only through info profile, sample type or child request type attribute rows.
        ''' Entries are kept unique by short description plus version, so one attribute is
        ''' transferred only once.
        ''' </summary>
        Protected Overridable Property AssociatedAttributes As New List(Of ITransferObject)
        Protected Overridable Property AssociatedInfoProfiles As New List(Of ITransferObject)
        ''' <summary>
        ''' Each tuple holds the info profile transfer object, the attribute transfer object and the
        ''' source RndvRtIpAu row. The attribute object is the same instance that is stored in
        ''' AssociatedAttributes, so its NewTargetObjectToTransfer is the one filled when that
        ''' attribute is transferred.
        ''' </summary>
        Protected Overridable Property AssociatedInfoProfileAttributes As New List(Of Tuple(Of IpTransferObject, AuTransferObject, RndvRtIpAu))
        Protected Overridable Property AssociatedSampleTypes As New List(Of ITransferObject)
        ''' <summary>
        ''' Each tuple holds the sample type transfer object, the shared attribute transfer object
        ''' and the source RndvRtStAu row, which carries the value and the sequence numbers.
        ''' </summary>
        Protected Overridable Property AssociatedSampleTypeAttributes As New List(Of Tuple(Of StTransferObject, AuTransferObject, RndvRtStAu))
        Protected Overridable Property AssociatedRequestTypes As New List(Of ITransferObject)
        ''' <summary>
        ''' Each tuple holds the child request type transfer object, the shared attribute transfer
        ''' object and the source RndvRtRtAu row.
        ''' </summary>
        Protected Overridable Property AssociatedRequestTypeAttributes As New List(Of Tuple(Of RtTransferObject, AuTransferObject, RndvRtRtAu))
        ''' <summary>
        ''' Locations come from RndvRtLo rows whose LO has a value. Rows without LO go to
        ''' AssociatedLocationTypesWithoutLocation, so every location row lands in exactly one of
        ''' the two lists.
        ''' </summary>
        Protected Overridable Property AssociatedLocations As New List(Of ITransferObject)
        Protected Overridable Property AssociatedLocationTypesWithoutLocation As New List(Of ITransferObject)

        ''' <summary>
        ''' Versioned history rows for the request type are read and written through the target unit
        ''' of work's request type history repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvRtHs)
            Get
                Return TargetUnitOfWork.RequestTypeHistoryRepository
            End Get
        End Property

        ''' <summary>
        ''' The base class looks up and creates the main RndvRt rows in the target through this
        ''' repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvRt)
            Get
                Return TargetUnitOfWork.RequestTypeRepository
            End Get
        End Property

#Region "Constructors"

        ''' <summary>
        ''' Builds the object from a sync DTO that the caller has already filled.
        ''' </summary>
        Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' Used for child request types found in RndvRtRt rows. The DTO takes the entity's short
        ''' description and version with type RequestTemplate. The same source and target units of
        ''' work are passed on, so a parent and its children write into one target unit of work.
        ''' </summary>
        Sub New(aEntity As RndvRt, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(New SyncObjectDTO() With
                       {
                           .ShortDescription = aEntity.SHORT_DESC,
                           .Type = ObjectType.RequestTemplate,
                           .Version = aEntity.VERSION
                       }, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' Leaves all setup to the parameterless base constructor.
        ''' </summary>
        Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Get Associated objects and set associations"

        ''' <summary>
        ''' The six collectors run in a fixed order. GetAssociatedAttributes must come first,
        ''' because the info profile, sample type and child request type collectors look up
        ''' attributes already in AssociatedAttributes and reuse those instances rather than adding
        ''' duplicates.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            GetAssociatedAttributes()
            GetAssociatedInfoProfiles()
            GetAssociatedSampleTypes()
            GetAssociatedRequestTypes()
            GetAssociatedLocations()
            GetAssociatedLocationTypesWithoutLocation()

            ' The lists are copied into AssociatedTransferObjects only after all collectors have
            ' run, so attributes appended by the info profile, sample type and child request type
            ' steps are included. Calling this method twice would append every object again.
            AssociatedTransferObjects.AddRange(AssociatedAttributes)
            AssociatedTransferObjects.AddRange(AssociatedInfoProfiles)
            AssociatedTransferObjects.AddRange(AssociatedSampleTypes)
            AssociatedTransferObjects.AddRange(AssociatedRequestTypes)
            AssociatedTransferObjects.AddRange(AssociatedLocations)
            AssociatedTransferObjects.AddRange(AssociatedLocationTypesWithoutLocation)
            ' Marks collection as done. This is the only place TransferAssociations' precondition
            ' becomes true.
            GetAssociationsInvoked = True
            Return AssociatedTransferObjects
        End Function

        ''' <summary>
        ''' Recreates every association row of the source request type in the target unit of work.
        ''' Each profile, sample type and child request type row is created before the
        ''' attribute-value rows that name the same parent. Every step reads
        ''' NewTargetObjectToTransfer of this object and of the associated objects, so those must
        ''' already be set.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()
            ' The guard logs and then throws, so no association row is written until the
            ' association lists have been built.
            If Not GetAssociationsInvoked Then
                Logger.Instance.Error("Association transfer can not execute without getting associations.")
                Throw New SynchronizationException("Association transfer can not execute without getting associations.")
            End If

            ' The lists are typed as ITransferObject. The typed For Each variable makes each
            ' element be cast, so an element of another type would raise InvalidCastException.
            For Each lAuTransferObject As AuTransferObject In AssociatedAttributes
                TransferRtAuAssociation(lAuTransferObject)
            Next

            For Each lIpTransferObject As IpTransferObject In AssociatedInfoProfiles
                TransferRtIpAssociation(lIpTransferObject)
            Next

            ' Attribute-value rows under info profiles are rebuilt from the tuples gathered during
            ' collection, not by re-reading the source database.
            For Each Atuple As Tuple(Of IpTransferObject, AuTransferObject, RndvRtIpAu) In AssociatedInfoProfileAttributes
                TransferRtIpAuAssociations(Atuple)
            Next

            For Each lStTransferObject As StTransferObject In AssociatedSampleTypes
                TransferRtStAssociation(lStTransferObject)
            Next

            For Each Atuple As Tuple(Of StTransferObject, AuTransferObject, RndvRtStAu) In AssociatedSampleTypeAttributes
                TransferRtStAuAssociations(Atuple)
            Next

            For Each lRtTransferObject As RtTransferObject In AssociatedRequestTypes
                TransferRtRtAssociation(lRtTransferObject)
            Next

            For Each Atuple As Tuple(Of RtTransferObject, AuTransferObject, RndvRtRtAu) In AssociatedRequestTypeAttributes
                TransferRtRtAuAssociations(Atuple)
            Next

            For Each lLoTransferObject As LoTransferObject In AssociatedLocations
                TransferRtLoAssociation(lLoTransferObject)
            Next

            For Each lLoTypeTransferObject As LoTypeTransferObject In AssociatedLocationTypesWithoutLocation
                TransferRtLoTypeAssociation(lLoTypeTransferObject)
            Next
        End Sub

#End Region

#Region "Transfer related Request Type data"

        ''' <summary>
        ''' The only related data for a request type is its class row, which is handled by
        ''' TransferRtCl.
        ''' </summary>
        Protected Overrides Sub TransferRelatedData()
            TransferRtCl()
        End Sub

#End Region

#Region "Get Access Rights"

        ''' <summary>
        ''' Turns the source access-right rows for this request type id and version into key/value
        ''' event details for the base class.
        ''' </summary>
        Protected Overrides Sub GetAccessRights(aSourceEntity As RndvRt)
            Dim lEventDetails As New List(Of CustomKeyValuePair(Of String, Object))

            Dim lSourceRtAcCollection As IQueryable(Of RndvRtAc) = SourceUnitOfWork.RequestTypeAccessRights.Read()
            ' Rows are filtered on both RT and VERSION, so the rights of other versions of the
            ' same request type are ignored.
            Dim lSourceRtAc As IQueryable(Of RndvRtAc) = lSourceRtAcCollection.Where(Function(x) x.RT = aSourceEntity.RT AndAlso x.VERSION = aSourceEntity.VERSION)
            If lSourceRtAc IsNot Nothing AndAlso lSourceRtAc.Count > 0 Then
                lEventDetails = GetAccessRightsFromList(lSourceRtAc)
            End If

            ' With no matching rows EventDetails becomes an empty array, never Nothing.
            EventDetails = lEventDetails.ToArray()
        End Sub

#End Region

#Region "UoW methods"
        ''' <summary>
        ''' Takes the target row that another RtTransferObject has already produced. Passing any
        ''' other transfer object type makes the cast throw InvalidCastException.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            NewTargetObjectToTransfer = CType(aTransferObject, RtTransferObject).NewTargetObjectToTransfer
        End Sub

        ''' <summary>
        ''' Stops the transfer with a SynchronizationException when the life cycle named by RQ_LC
        ''' and RQ_LC_VERSION has no counterpart in the target database.
        ''' </summary>
        Protected Overrides Sub OperationalLifecycleExists()
            If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork,
                                              ObjectFromSourceDB.RQ_LC, ObjectFromSourceDB.RQ_LC_VERSION) Then

                ' The source life cycle is read only to put its NAME into the log and exception
                ' text.
                Dim lRequiredSourceLifeCycle As RndvLc = SourceUnitOfWork.LifeCycleRepository.Read().FirstOrDefault(Function(x) x.LC = ObjectFromSourceDB.RQ_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.RQ_LC_VERSION.Value)
                Logger.Instance.ErrorFormat($"{SourceSyncObjectDTO.GetIdentityInformation} is not transferable: Required Life-cycle with short description = {lRequiredSourceLifeCycle.NAME} and version = {ObjectFromSourceDB.RQ_LC_VERSION} does not exist on the target database.")
                Throw New SynchronizationException($"{SourceSyncObjectDTO.GetIdentityInformation} is not transferable: Required Life-cycle with short description = {lRequiredSourceLifeCycle.NAME} and version = {ObjectFromSourceDB.RQ_LC_VERSION} does not exist on the target database.")
            End If
        End Sub

        ''' <summary>
        ''' Rewrites the life-cycle key on the entity passed in, replacing the source ids with the
        ''' ids of the matching target life cycle.
        ''' </summary>
        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvRt)
            Dim lTargetRQ_LC As RndvLc = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork,
                                                                             TargetUnitOfWork,
                                                                             aObjectFromSourceDB.RQ_LC, aObjectFromSourceDB.RQ_LC_VERSION)
            ' When no target life cycle resolves, both RQ_LC and RQ_LC_VERSION become 0 rather
            ' than keeping the source ids. For example, source RQ_LC 12 with version 2 and no
            ' match gives 0 and 0.
            aObjectFromSourceDB.RQ_LC = If(lTargetRQ_LC IsNot Nothing, lTargetRQ_LC.LC, 0)
            aObjectFromSourceDB.RQ_LC_VERSION = If(lTargetRQ_LC IsNot Nothing, lTargetRQ_LC.VERSION, 0)
        End Sub

#End Region

#Region "Get objects to be transfered"

        ''' <summary>
        ''' Get all attributes that must be transfered alongside with Request Type
        ''' </summary>
        Private Sub GetAssociatedAttributes()
            ' The set uses AttributeDefinitionComparer, so several RndvRtAu rows that point to the
            ' same attribute definition yield one transfer object.
            Dim lAttributesSet As HashSet(Of RndvAu) = GetSetOfAssociatedRndvAu()
            For Each lRndvAu As RndvAu In lAttributesSet
                AssociatedAttributes.Add(New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon,
                                                              StatusModifierApi, LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' Get all locations that must be transfered alongside with Request Type
        ''' </summary>
        Private Sub GetAssociatedLocations()
            ' A location referenced by several RndvRtLo rows yields one LoTransferObject, because
            ' GetSetOfAssociatedRndvLo removes duplicates with LocationDefinitionComparer.
            Dim lLocationsSet As HashSet(Of RndvLo) = GetSetOfAssociatedRndvLo()
            For Each lRndvLo As RndvLo In lLocationsSet
                AssociatedLocations.Add(New LoTransferObject(lRndvLo, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' Resolves each RndvRtLo row that has a location id to its source RndvLo and collects the
        ''' results in a set compared by LocationDefinitionComparer.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvLo() As HashSet(Of RndvLo)
            Dim lLocationsSet As New HashSet(Of RndvLo)(New LocationDefinitionComparer)
            For Each lRndvRtLo As RndvRtLo In Me.ObjectFromSourceDB.RndvRtLo
                If lRndvRtLo.LO.HasValue Then
                    Dim lRndvLo As RndvLo = SyncCommon.GetLocationByAssocId(SourceUnitOfWork, lRndvRtLo.LO.Value)
                    lLocationsSet.Add(lRndvLo)
                End If
            Next
            Return lLocationsSet
        End Function

        ''' <summary>
        ''' Builds one LoTypeTransferObject per distinct location type that is linked without a
        ''' concrete location.
        ''' </summary>
        Private Sub GetAssociatedLocationTypesWithoutLocation()
            Dim loLocationTypesSet As HashSet(Of RndvLoType) = GetSetOfAssociatedRndvLoType()
            For Each lRndvLoType As RndvLoType In loLocationTypesSet
                AssociatedLocationTypesWithoutLocation.Add(New LoTypeTransferObject(lRndvLoType, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' This is the complement of GetSetOfAssociatedRndvLo: only rows with an empty LO are read
        ''' here, and their LO_TYPE decides the location type.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvLoType() As HashSet(Of RndvLoType)
            Dim lLoTypesSet As New HashSet(Of RndvLoType)(New LocationTypeDefinitionComparer)
            For Each lRndvRtLo As RndvRtLo In Me.ObjectFromSourceDB.RndvRtLo
                'If lRndvRtLo exists and RndvRtLo.LO doesn't exist then get feature from lRndvRtLo.LO_TYPE
                If Not lRndvRtLo.LO.HasValue Then
                    Dim lRndvLoType As RndvLoType = SyncCommon.GetLocationTypeByAssocId(SourceUnitOfWork, lRndvRtLo.LO_TYPE)
                    lLoTypesSet.Add(lRndvLoType)
                End If
            Next
            Return lLoTypesSet
        End Function

        ''' <summary>
        ''' Resolves each RndvRtAu row through its AU and AU_VERSION pair. The
        ''' AttributeDefinitionComparer set removes repeats, for example two rows with the same
        ''' attribute at different AUSEQ.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
            Dim lAttributesSet As New HashSet(Of RndvAu)(New AttributeDefinitionComparer())
            For Each lRndvRtAu As RndvRtAu In Me.ObjectFromSourceDB.RndvRtAu
                Dim lRndvAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvRtAu.AU, lRndvRtAu.AU_VERSION)
                lAttributesSet.Add(lRndvAu)
            Next
            Return lAttributesSet
        End Function

        ''' <summary>
        ''' Collects the attribute-value rows stored under one info profile association and records
        ''' a tuple for each. It adds any attribute not yet present to AssociatedAttributes.
        ''' </summary>
        Private Sub GetAssociatedInfoProfileAttributes(aRndvRtIp As RndvRtIp, aIpTransferObject As IpTransferObject)
            ' The query does not filter on SEQ, so it returns the attribute rows of every sequence
            ' of this profile and version under this request type version. IP_VERSION.Value
            ' requires the association row to have a profile version.
            Dim lSourceRtIpAu As RndvRtIpAu() = (From x In SourceUnitOfWork.RequestTypeInfoProfileAttributes.Read()
                                                 Where x.RT = aRndvRtIp.RT AndAlso
                                                       x.VERSION = aRndvRtIp.VERSION AndAlso
                                                       x.IP = aRndvRtIp.IP AndAlso
                                                       x.IP_VERSION = aRndvRtIp.IP_VERSION.Value).ToArray()

            Dim lAttributesList As New List(Of RndvAu)
            For Each lRndvRtIpAu In lSourceRtIpAu
                Dim lRndvAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvRtIpAu.AU, lRndvRtIpAu.AU_VERSION)
                Dim lAuTransferObject As New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon,
                                                              StatusModifierApi, LanguageEntityTransferer)
                ' An attribute counts as already present when an entry has the same source short
                ' description and version. In that case the existing instance is used, so the
                ' tuple and AssociatedAttributes share one object and one target row.
                If Not AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION) Then
                    AssociatedAttributes.Add(lAuTransferObject)
                Else
                    lAuTransferObject = DirectCast(AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION).First, AuTransferObject)
                End If
                ' One tuple is recorded for every source RndvRtIpAu row, even when the attribute
                ' itself is shared with other rows.
                AssociatedInfoProfileAttributes.Add(New Tuple(Of IpTransferObject, AuTransferObject, RndvRtIpAu)(aIpTransferObject, lAuTransferObject, lRndvRtIpAu))
                lAttributesList.Add(lRndvAu)
            Next
        End Sub

        ''' <summary>
        ''' Same steps as GetAssociatedInfoProfileAttributes, for attribute-value rows stored under
        ''' one sample type association. The match uses RT, VERSION, ST and ST_VERSION, and
        ''' ST_VERSION must have a value.
        ''' </summary>
        Private Sub GetAssociatedSampleTypeAttributes(aRndvRtSt As RndvRtSt, aStTransferObject As StTransferObject)
            Dim lSourceRtStAu As RndvRtStAu() = (From x In SourceUnitOfWork.RequestTypeSampleTypeAttributes.Read()
                                                 Where x.RT = aRndvRtSt.RT AndAlso
                                                       x.VERSION = aRndvRtSt.VERSION AndAlso
                                                       x.ST = aRndvRtSt.ST AndAlso
                                                       x.ST_VERSION = aRndvRtSt.ST_VERSION.Value).ToArray()

            Dim lAttributesList As New List(Of RndvAu)
            For Each lRndvRtStAu In lSourceRtStAu
                Dim lRndvAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvRtStAu.AU, lRndvRtStAu.AU_VERSION)
                Dim lAuTransferObject As New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon,
                                                              StatusModifierApi, LanguageEntityTransferer)
                ' Reuses an existing attribute object with the same short description and version,
                ' so sample type values and direct attributes point at the same transfer.
                If Not AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION) Then
                    AssociatedAttributes.Add(lAuTransferObject)
                Else
                    lAuTransferObject = DirectCast(AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION).First, AuTransferObject)
                End If
                AssociatedSampleTypeAttributes.Add(New Tuple(Of StTransferObject, AuTransferObject, RndvRtStAu)(aStTransferObject, lAuTransferObject, lRndvRtStAu))
                lAttributesList.Add(lRndvAu)
            Next
        End Sub

        ''' <summary>
        ''' Same steps for attribute-value rows under one child request type link. Rows are matched
        ''' on the parent RT and VERSION plus RT_CHILD and RT_CHILD_VERSION, and RT_CHILD_VERSION
        ''' must have a value.
        ''' </summary>
        Private Sub GetAssociatedRequestTypeAttributes(aRndvRtRt As RndvRtRt, aRtTransferObject As RtTransferObject)
            Dim lSourceRtRtAu As RndvRtRtAu() = (From x In SourceUnitOfWork.RequestTypeRequestAttributes.Read()
                                                 Where x.RT = aRndvRtRt.RT AndAlso
                                                       x.VERSION = aRndvRtRt.VERSION AndAlso
                                                       x.RT_CHILD = aRndvRtRt.RT_CHILD AndAlso
                                                       x.RT_CHILD_VERSION = aRndvRtRt.RT_CHILD_VERSION.Value).ToArray()

            Dim lAttributesList As New List(Of RndvAu)
            For Each lRndvRtRtAu In lSourceRtRtAu
                Dim lRndvAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvRtRtAu.AU, lRndvRtRtAu.AU_VERSION)
                Dim lAuTransferObject As New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon,
                                                              StatusModifierApi, LanguageEntityTransferer)
                If Not AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION) Then
                    AssociatedAttributes.Add(lAuTransferObject)
                Else
                    lAuTransferObject = DirectCast(AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION).First, AuTransferObject)
                End If
                AssociatedRequestTypeAttributes.Add(New Tuple(Of RtTransferObject, AuTransferObject, RndvRtRtAu)(aRtTransferObject, lAuTransferObject, lRndvRtRtAu))
                lAttributesList.Add(lRndvAu)
            Next
        End Sub

        ''' <summary>
        ''' Builds one IpTransferObject per distinct info profile definition, using
        ''' InfoProfileComparer. Attributes are collected only for the first association row that
        ''' yields a given definition. Because the attribute query ignores SEQ, that first call also
        ''' picks up the values stored under later rows of the same profile and version.
        ''' </summary>
        Private Sub GetAssociatedInfoProfiles()
            Dim lInfoProfileDefList As New List(Of RndvIp)
            For Each lRndvRtIp As RndvRtIp In ObjectFromSourceDB.RndvRtIp
                Dim lRndvIpDef As RndvIp = SyncCommon.GetInfoProfileByAssocIdAndVersion(SourceUnitOfWork, lRndvRtIp.IP, lRndvRtIp.IP_VERSION)
                If Not lInfoProfileDefList.Contains(lRndvIpDef, New InfoProfileComparer) Then
                    Dim lTransferObject As New IpTransferObject(lRndvIpDef, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                    AssociatedInfoProfiles.Add(lTransferObject)

                    GetAssociatedInfoProfileAttributes(lRndvRtIp, lTransferObject)

                    lInfoProfileDefList.Add(lRndvIpDef)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Same pattern for sample types, using SampleTypeComparer. Attributes are gathered once
        ''' per distinct sample type definition, through the first RndvRtSt row that resolves to it.
        ''' </summary>
        Private Sub GetAssociatedSampleTypes()
            Dim lSampleTypeDefList As New List(Of RndvSt)
            For Each lRndvRtSt As RndvRtSt In ObjectFromSourceDB.RndvRtSt
                Dim lRndvStDef As RndvSt = SyncCommon.GetSampleTypeByAssocIdAndVersion(SourceUnitOfWork, lRndvRtSt.ST, lRndvRtSt.ST_VERSION)
                If Not lSampleTypeDefList.Contains(lRndvStDef, New SampleTypeComparer) Then
                    Dim lTransferObject As New StTransferObject(lRndvStDef, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                    AssociatedSampleTypes.Add(lTransferObject)

                    GetAssociatedSampleTypeAttributes(lRndvRtSt, lTransferObject)

                    lSampleTypeDefList.Add(lRndvStDef)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Finds the child request types linked from this request type version and creates a new
        ''' RtTransferObject for each distinct child.
        ''' </summary>
        Private Sub GetAssociatedRequestTypes()
            Dim lRequestTypeSetAlongRelatedEntities As New List(Of RndvRt)

            ' Links are read from the source repository and filtered by this object's RT and
            ' VERSION, not through a navigation collection as for the other association kinds.
            Dim lRtRtSet As IQueryable(Of RndvRtRt) = SourceUnitOfWork.RequestTypeRequests.Read().Where(Function(x) x.RT = ObjectFromSourceDB.RT And x.VERSION = ObjectFromSourceDB.VERSION)
            If lRtRtSet IsNot Nothing AndAlso lRtRtSet.Any Then
                For Each lRndvRtRt As RndvRtRt In lRtRtSet
                    Dim lRelatedSourceRequestType As RndvRt = SyncCommon.GetRequestTypeByAssocIdAndVersion(SourceUnitOfWork, lRndvRtRt.RT_CHILD, lRndvRtRt.RT_CHILD_VERSION)

                    ' RequestTypeComparer decides whether two rows point to the same child
                    ' definition. Only the first row for a child creates a transfer object and
                    ' triggers attribute collection.
                    If Not lRequestTypeSetAlongRelatedEntities.Contains(lRelatedSourceRequestType, New RequestTypeComparer) Then
                        Dim lRtTransferObject As New RtTransferObject(lRelatedSourceRequestType, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                        AssociatedRequestTypes.Add(lRtTransferObject)

                        GetAssociatedRequestTypeAttributes(lRndvRtRt, lRtTransferObject)

                        lRequestTypeSetAlongRelatedEntities.Add(lRelatedSourceRequestType)
                    End If
                Next
            End If
        End Sub

#End Region

#Region "Transfer Associated Objects"

        ''' <summary>
        ''' Writes one target RndvRtAu row for each source row of this request type that belongs to
        ''' the given attribute. Each new row keeps the source AUSEQ and VALUE and is followed by
        ''' its language entities.
        ''' </summary>
        Private Sub TransferRtAuAssociation(aAssociatedAuTransferObject As AuTransferObject)
            ' This matches on AU and on the attribute version the row's AU_VERSION resolves to.
            ' Attributes that reached AssociatedAttributes only through info profile, sample type
            ' or child request type rows match nothing here, so no row is created for them.
            Dim lRtAuItemColl As List(Of RndvRtAu) = ObjectFromSourceDB.RndvRtAu.Where(Function(x) x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU AndAlso
                                                                                                   x.RT = ObjectFromSourceDB.RT AndAlso
                                                                                                   x.VERSION = ObjectFromSourceDB.VERSION AndAlso
                                                                                                   SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, x.AU, x.AU_VERSION).VERSION = aAssociatedAuTransferObject.ObjectFromSourceDB.VERSION).ToList()
            If lRtAuItemColl IsNot Nothing AndAlso lRtAuItemColl.Count > 0 Then
                For Each lRtAuItem As RndvRtAu In lRtAuItemColl
                    ' A version of -1 is copied unchanged, and any other version becomes the
                    ' attribute's new target version. For example, AU_VERSION 3 with the attribute
                    ' written as target version 5 gives 5, while -1 stays -1. IIf evaluates both
                    ' branches, so the attribute's NewTargetObjectToTransfer must be set in either
                    ' case.
                    Dim lTargetVersion As Decimal = Convert.ToDecimal(IIf(lRtAuItem.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), System.Globalization.CultureInfo.InvariantCulture)

                    Dim lNewRtAu As New RndvRtAu() With
                    {
                        .RT = NewTargetObjectToTransfer.RT,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                        .AU_VERSION = lTargetVersion,
                        .AUSEQ = lRtAuItem.AUSEQ,
                        .VALUE = lRtAuItem.VALUE
                    }

                    TargetUnitOfWork.RequestTypeAttributes.Create(lNewRtAu)

                    'Transfer related language entities
                    TransferLanguageEntities(lRtAuItem, lNewRtAu)

                Next
            End If
        End Sub
        ''' <summary>
        ''' Recreates the RndvRtLo rows that point to the given location. It copies SEQUENCE and
        ''' takes LO and LO_TYPE from the location's target row.
        ''' </summary>
        Private Sub TransferRtLoAssociation(aAssociatedLoTransferObject As LoTransferObject)
            Dim lRtLoItemColl As List(Of RndvRtLo) = ObjectFromSourceDB.RndvRtLo.Where(Function(x) x.LO.HasValue AndAlso
                                                                                                   x.LO.Value = aAssociatedLoTransferObject.ObjectFromSourceDB.LO AndAlso
                                                                                                   x.RT = ObjectFromSourceDB.RT AndAlso
                                                                                                   x.VERSION = ObjectFromSourceDB.VERSION).ToList()
            If lRtLoItemColl IsNot Nothing AndAlso lRtLoItemColl.Count > 0 Then
                For Each lRtLoItem As RndvRtLo In lRtLoItemColl
                    Dim lNewRtLo As New RndvRtLo() With
                    {
                        .RT = NewTargetObjectToTransfer.RT,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .LO_TYPE = aAssociatedLoTransferObject.NewTargetObjectToTransfer.LO_TYPE,
                        .SEQUENCE = lRtLoItem.SEQUENCE,
                        .LO = aAssociatedLoTransferObject.NewTargetObjectToTransfer.LO
                    }
                    TargetUnitOfWork.RequestTypeLocations.Create(lNewRtLo)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Recreates location rows that have only a location type. They match on LO_TYPE with an
        ''' empty LO, and the new row is left without an LO.
        ''' </summary>
        Private Sub TransferRtLoTypeAssociation(aAssociatedloTypeTransferObject As LoTypeTransferObject)
            Dim lRtLoItemColl As List(Of RndvRtLo) = ObjectFromSourceDB.RndvRtLo.Where(Function(x) Not x.LO.HasValue AndAlso
                                                                                                   x.LO_TYPE = aAssociatedloTypeTransferObject.ObjectFromSourceDB.LO_TYPE AndAlso
                                                                                                   x.RT = ObjectFromSourceDB.RT AndAlso
                                                                                                   x.VERSION = ObjectFromSourceDB.VERSION).ToList()
            If lRtLoItemColl IsNot Nothing AndAlso lRtLoItemColl.Count > 0 Then
                For Each lRtLoItem As RndvRtLo In lRtLoItemColl
                    Dim lNewRtLo As New RndvRtLo() With
                    {
                        .RT = NewTargetObjectToTransfer.RT,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .LO_TYPE = aAssociatedloTypeTransferObject.NewTargetObjectToTransfer.LO_TYPE,
                        .SEQUENCE = lRtLoItem.SEQUENCE
                    }
                    TargetUnitOfWork.RequestTypeLocations.Create(lNewRtLo)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Recreates every RndvRtIp row for the given info profile id under this request type
        ''' version. Several rows with different SEQ values each produce their own target row.
        ''' </summary>
        Private Sub TransferRtIpAssociation(aAssociatedIpTranferObject As IpTransferObject)
            Dim lRtIpItemColl As List(Of RndvRtIp) = ObjectFromSourceDB.RndvRtIp.Where(Function(x) x.IP = aAssociatedIpTranferObject.ObjectFromSourceDB.IP AndAlso
                                                                                                   x.RT = ObjectFromSourceDB.RT AndAlso
                                                                                                   x.VERSION = ObjectFromSourceDB.VERSION).ToList()
            If lRtIpItemColl IsNot Nothing AndAlso lRtIpItemColl.Count > 0 Then
                For Each lRtIpItem As RndvRtIp In lRtIpItemColl
                    ' A profile version of -1 is kept, and any other version is replaced by the
                    ' profile's new target version. IP_VERSION.Value requires the source row to
                    ' have a version.
                    Dim lTargetVersion As Decimal = Convert.ToDecimal(IIf(lRtIpItem.IP_VERSION.Value = -1, -1, aAssociatedIpTranferObject.NewTargetObjectToTransfer.VERSION), System.Globalization.CultureInfo.InvariantCulture)

                    ' The copy carries every column, including the frequency and scheduling
                    ' fields. The key columns are then overwritten with target ids, and
                    ' SetRtIpAssignmentFrequencyProperties resets the scheduling fields.
                    Dim lNewRtIp As RndvRtIp = GetShallowCopyRndvRtIp(lRtIpItem)
                    lNewRtIp.RT = NewTargetObjectToTransfer.RT
                    lNewRtIp.VERSION = NewTargetObjectToTransfer.VERSION
                    lNewRtIp.IP = aAssociatedIpTranferObject.NewTargetObjectToTransfer.IP
                    lNewRtIp.IP_VERSION = lTargetVersion

                    SetRtIpAssignmentFrequencyProperties(lNewRtIp, aAssociatedIpTranferObject.ObjectFromTargetDB)

                    TargetUnitOfWork.RequestTypeInfoProfiles.Create(lNewRtIp)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Resets the last-schedule counters on a new target request type. It keeps the counters
        ''' from the existing target row only when all four frequency settings are unchanged. For
        ''' example, if FREQ_VAL goes from 2 to 3, LAST_CNT becomes 0.
        ''' </summary>
        Private Sub SetRtAssignmentFrequencyProperties(aTargetEntity As RndvRt)
            aTargetEntity.LAST_SCHED = Nothing
            aTargetEntity.LAST_CNT = 0
            aTargetEntity.LAST_VAL = Nothing

            ' With no existing target row there is nothing to carry over, so the counters stay
            ' cleared.
            If ObjectFromTargetDB IsNot Nothing Then
                If aTargetEntity.FREQ_TP = ObjectFromTargetDB.FREQ_TP AndAlso
                   aTargetEntity.FREQ_UNIT = ObjectFromTargetDB.FREQ_UNIT AndAlso
                   aTargetEntity.INVERT_FREQ = ObjectFromTargetDB.INVERT_FREQ AndAlso
                   aTargetEntity.FREQ_VAL = ObjectFromTargetDB.FREQ_VAL Then

                    aTargetEntity.LAST_SCHED = ObjectFromTargetDB.LAST_SCHED
                    aTargetEntity.LAST_CNT = ObjectFromTargetDB.LAST_CNT
                    aTargetEntity.LAST_VAL = ObjectFromTargetDB.LAST_VAL
                End If
            End If
        End Sub
        ''' <summary>
        ''' Same reset-or-keep rule for one new profile association row. The matching existing row
        ''' must belong to the current target request type version, name the target profile with its
        ''' version or -1, and have the same SEQ.
        ''' </summary>
        Private Sub SetRtIpAssignmentFrequencyProperties(ByRef aNewTargetRtIp As RndvRtIp, aIpObjectFromTargetDB As RndvIp)
            aNewTargetRtIp.LAST_SCHED = Nothing
            aNewTargetRtIp.LAST_CNT = 0
            aNewTargetRtIp.LAST_VAL = Nothing

            If ObjectFromTargetDB IsNot Nothing AndAlso aIpObjectFromTargetDB IsNot Nothing Then
                ' SEQ is copied into a local before the lambda, and it is the only field tying a
                ' new row to an old one. Two rows for the same profile are told apart only by this
                ' value.
                Dim lSeq As Decimal = aNewTargetRtIp.SEQ
                Dim lRtIpTargetCollection As IEnumerable(Of RndvRtIp) = ObjectFromTargetDB.RndvRtIp.Where(Function(x) x.RT = ObjectFromTargetDB.RT AndAlso
                                                                                                                       x.VERSION = ObjectFromTargetDB.VERSION AndAlso
                                                                                                                       x.IP = aIpObjectFromTargetDB.IP AndAlso
                                                                                                                       (x.IP_VERSION.Value = aIpObjectFromTargetDB.VERSION OrElse x.IP_VERSION.Value = -1) AndAlso
                                                                                                                       x.SEQ = lSeq)

                ' Only the first matching target row is compared. If its frequency differs in any
                ' of the four settings, the cleared values from the top of the method remain.
                If lRtIpTargetCollection IsNot Nothing AndAlso lRtIpTargetCollection.Count > 0 Then
                    Dim lRtIpFromTarget As RndvRtIp = lRtIpTargetCollection.First
                    If aNewTargetRtIp.FREQ_TP = lRtIpFromTarget.FREQ_TP AndAlso
                       aNewTargetRtIp.FREQ_UNIT = lRtIpFromTarget.FREQ_UNIT AndAlso
                       aNewTargetRtIp.INVERT_FREQ = lRtIpFromTarget.INVERT_FREQ AndAlso
                       aNewTargetRtIp.FREQ_VAL = lRtIpFromTarget.FREQ_VAL Then

                        aNewTargetRtIp.LAST_SCHED = lRtIpFromTarget.LAST_SCHED
                        aNewTargetRtIp.LAST_CNT = lRtIpFromTarget.LAST_CNT
                        aNewTargetRtIp.LAST_VAL = lRtIpFromTarget.LAST_VAL
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Recreates each RndvRtSt row for the given sample type id. ST_VERSION keeps -1 or takes
        ''' the sample type's new target version, and the scheduling fields go through
        ''' SetRtStAssignmentFrequencyProperties.
        ''' </summary>
        Private Sub TransferRtStAssociation(aAssociatedStTranferObject As StTransferObject)
            Dim lRtStItemColl As List(Of RndvRtSt) = ObjectFromSourceDB.RndvRtSt.Where(Function(x) x.ST = aAssociatedStTranferObject.ObjectFromSourceDB.ST AndAlso
                                                                                                   x.RT = ObjectFromSourceDB.RT AndAlso
                                                                                                   x.VERSION = ObjectFromSourceDB.VERSION).ToList()
            If lRtStItemColl IsNot Nothing AndAlso lRtStItemColl.Count > 0 Then
                For Each lRtStItem As RndvRtSt In lRtStItemColl
                    Dim lTargetVersion As Decimal = Convert.ToDecimal(IIf(lRtStItem.ST_VERSION.Value = -1, -1, aAssociatedStTranferObject.NewTargetObjectToTransfer.VERSION), System.Globalization.CultureInfo.InvariantCulture)

                    Dim lNewRtSt As RndvRtSt = GetShallowCopyRndvRtSt(lRtStItem)
                    lNewRtSt.RT = NewTargetObjectToTransfer.RT
                    lNewRtSt.VERSION = NewTargetObjectToTransfer.VERSION
                    lNewRtSt.ST = aAssociatedStTranferObject.NewTargetObjectToTransfer.ST
                    lNewRtSt.ST_VERSION = lTargetVersion

                    SetRtStAssignmentFrequencyProperties(lNewRtSt, aAssociatedStTranferObject.ObjectFromTargetDB)

                    TargetUnitOfWork.RequestTypeSampleTypes.Create(lNewRtSt)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Sample type version of the reset-or-keep rule. The old target row is found by the target
        ''' request type version, the target sample type id, an ST_VERSION equal to the target
        ''' version or -1, and the same SEQ.
        ''' </summary>
        Private Sub SetRtStAssignmentFrequencyProperties(ByRef aNewTargetRtSt As RndvRtSt, aStObjectFromTargetDB As RndvSt)
            aNewTargetRtSt.LAST_SCHED = Nothing
            aNewTargetRtSt.LAST_CNT = 0
            aNewTargetRtSt.LAST_VAL = Nothing

            If ObjectFromTargetDB IsNot Nothing AndAlso aStObjectFromTargetDB IsNot Nothing Then
                Dim lSeq As Decimal = aNewTargetRtSt.SEQ
                Dim lRtStTargetCollection As IEnumerable(Of RndvRtSt) = ObjectFromTargetDB.RndvRtSt.Where(Function(x) x.RT = ObjectFromTargetDB.RT AndAlso
                                                                                                                       x.VERSION = ObjectFromTargetDB.VERSION AndAlso
                                                                                                                       x.ST = aStObjectFromTargetDB.ST AndAlso
                                                                                                                       (x.ST_VERSION.Value = aStObjectFromTargetDB.VERSION OrElse x.ST_VERSION.Value = -1) AndAlso
                                                                                                                       x.SEQ = lSeq)

                If lRtStTargetCollection IsNot Nothing AndAlso lRtStTargetCollection.Count > 0 Then
                    Dim lRtStFromTarget As RndvRtSt = lRtStTargetCollection.First
                    If aNewTargetRtSt.FREQ_TP = lRtStFromTarget.FREQ_TP AndAlso
                       aNewTargetRtSt.FREQ_UNIT = lRtStFromTarget.FREQ_UNIT AndAlso
                       aNewTargetRtSt.INVERT_FREQ = lRtStFromTarget.INVERT_FREQ AndAlso
                       aNewTargetRtSt.FREQ_VAL = lRtStFromTarget.FREQ_VAL Then

                        aNewTargetRtSt.LAST_SCHED = lRtStFromTarget.LAST_SCHED
                        aNewTargetRtSt.LAST_CNT = lRtStFromTarget.LAST_CNT
                        aNewTargetRtSt.LAST_VAL = lRtStFromTarget.LAST_VAL
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Recreates the parent-to-child rows pointing at the given child. It reads them again from
        ''' the source repository and matches on the child's RT id only, so rows for any version of
        ''' that child id are included.
        ''' </summary>
        Private Sub TransferRtRtAssociation(aAssociatedRtTranferObject As RtTransferObject)
            Dim lRtRtItemColl As List(Of RndvRtRt) = (From x In SourceUnitOfWork.RequestTypeRequests.Read()
                                                      Where x.RT_CHILD = aAssociatedRtTranferObject.ObjectFromSourceDB.RT AndAlso
                                                            x.RT = ObjectFromSourceDB.RT AndAlso
                                                            x.VERSION = ObjectFromSourceDB.VERSION).ToList()
            If lRtRtItemColl IsNot Nothing AndAlso lRtRtItemColl.Count > 0 Then
                For Each lRtRtItem As RndvRtRt In lRtRtItemColl
                    ' RT_CHILD_VERSION -1 stays -1, and any other value becomes the child's new
                    ' target version. RT_CHILD_VERSION.Value requires the row to have a child
                    ' version.
                    Dim lTargetVersion As Decimal = Convert.ToDecimal(IIf(lRtRtItem.RT_CHILD_VERSION.Value = -1, -1,
                                                                        aAssociatedRtTranferObject.NewTargetObjectToTransfer.
                                                                                                   VERSION),
                                                                    System.Globalization.CultureInfo.InvariantCulture)

                    Dim lNewRtRt As RndvRtRt = GetShallowCopyRndvRtRt(lRtRtItem)
                    lNewRtRt.RT = NewTargetObjectToTransfer.RT
                    lNewRtRt.VERSION = NewTargetObjectToTransfer.VERSION
                    lNewRtRt.RT_CHILD = aAssociatedRtTranferObject.NewTargetObjectToTransfer.RT
                    lNewRtRt.RT_CHILD_VERSION = lTargetVersion

                    SetRtRtAssignmentFrequencyProperties(lNewRtRt, aAssociatedRtTranferObject.ObjectFromTargetDB)

                    TargetUnitOfWork.RequestTypeRequests.Create(lNewRtRt)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Reset-or-keep rule for child request type rows. Unlike the profile and sample type
        ''' variants, it queries the target repository rather than a navigation collection of
        ''' ObjectFromTargetDB.
        ''' </summary>
        Private Sub SetRtRtAssignmentFrequencyProperties(ByRef aNewTargetRtRt As RndvRtRt, aRtObjectFromTargetDB As RndvRt)
            aNewTargetRtRt.LAST_SCHED = Nothing
            aNewTargetRtRt.LAST_CNT = 0
            aNewTargetRtRt.LAST_VAL = Nothing

            If ObjectFromTargetDB IsNot Nothing AndAlso aRtObjectFromTargetDB IsNot Nothing Then
                Dim lSeq As Decimal = aNewTargetRtRt.SEQ
                Dim lRtRtTargetCollection As IQueryable(Of RndvRtRt) = TargetUnitOfWork.RequestTypeRequests.Read().Where(Function(x) x.RT = ObjectFromTargetDB.RT AndAlso
                                                                                                                                     x.VERSION = ObjectFromTargetDB.VERSION AndAlso
                                                                                                                                     x.RT_CHILD = aRtObjectFromTargetDB.RT AndAlso
                                                                                                                                     (x.RT_CHILD_VERSION.Value = aRtObjectFromTargetDB.VERSION OrElse x.RT_CHILD_VERSION.Value = -1) AndAlso
                                                                                                                                     x.SEQ = lSeq)
                If lRtRtTargetCollection IsNot Nothing AndAlso lRtRtTargetCollection.Count > 0 Then
                    Dim lRtRtFromTarget As RndvRtRt = lRtRtTargetCollection.First
                    If aNewTargetRtRt.FREQ_TP = lRtRtFromTarget.FREQ_TP AndAlso
                       aNewTargetRtRt.FREQ_UNIT = lRtRtFromTarget.FREQ_UNIT AndAlso
                       aNewTargetRtRt.INVERT_FREQ = lRtRtFromTarget.INVERT_FREQ AndAlso
                       aNewTargetRtRt.FREQ_VAL = lRtRtFromTarget.FREQ_VAL Then

                        aNewTargetRtRt.LAST_SCHED = lRtRtFromTarget.LAST_SCHED
                        aNewTargetRtRt.LAST_CNT = lRtRtFromTarget.LAST_CNT
                        aNewTargetRtRt.LAST_VAL = lRtRtFromTarget.LAST_VAL
                    End If
                End If
            End If
        End Sub

#End Region

#Region "Check existing conditions"

        ''' <summary>
        ''' Returns False, meaning skip, only when the source row exists, its context resolves in
        ''' the target, and the target already holds the same version. Every other case returns
        ''' True.
        ''' </summary>
        Public Overrides Function CheckIfMustBeTransfered() As Boolean
            ' ContextExistsInTargetDb is evaluated before the target row is checked, so
            ' TargetContextId is resolved, or an exception is thrown, even for request types that
            ' do not yet exist in the target.
            If ObjectFromSourceDB IsNot Nothing AndAlso
               ContextExistsInTargetDb() AndAlso
               ObjectFromTargetDB IsNot Nothing AndAlso
               ObjectFromTargetDB.VERSION = ObjectFromSourceDB.VERSION Then

                ' A skipped request type still exposes the existing target row as
                ' NewTargetObjectToTransfer. A parent transfer can then read its RT and VERSION
                ' when it builds RndvRtRt rows.
                NewTargetObjectToTransfer = ObjectFromTargetDB
                Logger.Instance.Info($"Skipped synchronization of {SourceSyncObjectDTO.GetIdentityInformation}. No changes were detected.")
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Returns True or throws, and never returns False. Its job is the side effect of setting
        ''' TargetContextId. A context that is Nothing or not above zero skips all lookups and
        ''' leaves TargetContextId as it was.
        ''' </summary>
        Private Function ContextExistsInTargetDb() As Boolean

            If ObjectFromSourceDB.CONTEXT.HasValue AndAlso ObjectFromSourceDB.CONTEXT > 0 Then

                Dim lSourceContextCollection As IQueryable(Of RndvContext) = SourceUnitOfWork.Context.Read.Where(Function(x) x.CONTEXT = ObjectFromSourceDB.CONTEXT.Value)

                If lSourceContextCollection IsNot Nothing AndAlso lSourceContextCollection.Count > 0 Then
                    Dim lSourceContextDescription As String = lSourceContextCollection.First.DESCRIPTION
                    ' The context is mapped through its DESCRIPTION text, so source and target
                    ' context ids need not be equal. When several target contexts share the
                    ' description, the first one is taken.
                    Dim lTargetContextCollection As IQueryable(Of RndvContext) = TargetUnitOfWork.Context.Read.
                        Where(Function(x) x.DESCRIPTION.Equals(lSourceContextDescription))

                    If lTargetContextCollection Is Nothing OrElse lTargetContextCollection.Count = 0 Then
                        Logger.Instance.ErrorFormat("Context with description ""{0}"" of {1} was not found in target database.", lSourceContextCollection.First.DESCRIPTION, SourceSyncObjectDTO.GetIdentityInformation)
                        Throw New SynchronizationException("Context with description ""{0}"" of {1} was not found in target database.", lSourceContextCollection.First.DESCRIPTION, SourceSyncObjectDTO.GetIdentityInformation)
                    Else
                        TargetContextId = lTargetContextCollection.First.CONTEXT
                    End If
                Else
                    ' A context id on the request type with no source context row is also treated
                    ' as an error rather than being ignored.
                    Logger.Instance.ErrorFormat("Context with id ""{0}"" of {1} was not found in source database.", ObjectFromSourceDB.CONTEXT, SourceSyncObjectDTO.GetIdentityInformation)
                    Throw New SynchronizationException("Context with id ""{0}"" of {1} was not found in source database.", ObjectFromSourceDB.CONTEXT.ToString(), SourceSyncObjectDTO.GetIdentityInformation)
                End If
            End If

            Return True
        End Function

#End Region

#Region "Shallow Copy"

        ''' <summary>
        ''' Copies only the scalar columns of RndvRt. The association collections such as RndvRtAu
        ''' and RndvRtIp are not copied, because TransferAssociations rebuilds them. The scheduling
        ''' fields copied here are replaced when SetSpecificEntityProperties runs on the same
        ''' entity.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvRt
            Return New RndvRt With {
                .RT = ObjectFromSourceDB.RT,
                .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
                .VERSION = ObjectFromSourceDB.VERSION,
                .RT_CL = ObjectFromSourceDB.RT_CL,
                .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
                .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
                .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
                .IS_TEMPLATE = ObjectFromSourceDB.IS_TEMPLATE,
                .INHERIT_AU = ObjectFromSourceDB.INHERIT_AU,
                .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
                .RT_CLASS = ObjectFromSourceDB.RT_CLASS,
                .LOG_HS = ObjectFromSourceDB.LOG_HS,
                .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
                .ACTIVE = ObjectFromSourceDB.ACTIVE,
                .LC = ObjectFromSourceDB.LC,
                .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
                .SS = ObjectFromSourceDB.SS,
                .CONFIRM_USERID = ObjectFromSourceDB.CONFIRM_USERID,
                .FREQ_TP = ObjectFromSourceDB.FREQ_TP,
                .FREQ_VAL = ObjectFromSourceDB.FREQ_VAL,
                .FREQ_UNIT = ObjectFromSourceDB.FREQ_UNIT,
                .INVERT_FREQ = ObjectFromSourceDB.INVERT_FREQ,
                .LAST_SCHED = ObjectFromSourceDB.LAST_SCHED,
                .LAST_CNT = ObjectFromSourceDB.LAST_CNT,
                .LAST_VAL = ObjectFromSourceDB.LAST_VAL,
                .PRIORITY = ObjectFromSourceDB.PRIORITY,
                .LABEL_FORMAT = ObjectFromSourceDB.LABEL_FORMAT,
                .DESCR_DOC = ObjectFromSourceDB.DESCR_DOC,
                .DESCR_DOC_VERSION = ObjectFromSourceDB.DESCR_DOC_VERSION,
                .ALLOW_ANY_ST = ObjectFromSourceDB.ALLOW_ANY_ST,
                .ALLOW_ANY_IP = ObjectFromSourceDB.ALLOW_ANY_IP,
                .SC_UC = ObjectFromSourceDB.SC_UC,
                .INHERIT_GK = ObjectFromSourceDB.INHERIT_GK,
                .CONTEXT = ObjectFromSourceDB.CONTEXT,
                .NR_PLANNED_RQ = ObjectFromSourceDB.NR_PLANNED_RQ,
                .ALLOW_NEW_SC = ObjectFromSourceDB.ALLOW_NEW_SC,
                .ADD_STPP = ObjectFromSourceDB.ADD_STPP,
                .PLANNED_RESPONSIBLE = ObjectFromSourceDB.PLANNED_RESPONSIBLE,
                .RQ_UC = ObjectFromSourceDB.RQ_UC,
                .RQ_LC = ObjectFromSourceDB.RQ_LC,
                .RQ_LC_VERSION = ObjectFromSourceDB.RQ_LC_VERSION,
                .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED
                                                }
        End Function

        ''' <summary>
        ''' This overload gives the target row the id passed in. It also sets the target context
        ''' found by ContextExistsInTargetDb and applies the scheduling reset-or-keep rule.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvRt, aID As Decimal)
            aTargetEntity.RT = aID
            aTargetEntity.CONTEXT = TargetContextId

            'Clear last transfer data
            SetRtAssignmentFrequencyProperties(aTargetEntity)
        End Sub

        ''' <summary>
        ''' This overload keeps the source RT id on the target row. Context and scheduling fields
        ''' are handled as in the id overload.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvRt, aSourceEntity As RndvRt)
            aTargetEntity.RT = aSourceEntity.RT
            aTargetEntity.CONTEXT = TargetContextId

            'Clear last transfer data
            SetRtAssignmentFrequencyProperties(aTargetEntity)
        End Sub

        ''' <summary>
        ''' The history row repeats the target key and version and marks the event with the
        ''' RequestTypeTransferred description text.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvRt, aTargetHistoryEntity As RndvRtHs)
            aTargetHistoryEntity.RT = aTargetEntity.RT
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.WHAT = What.RequestTypeTransferred.GetDescription()
        End Sub

        ''' <summary>
        ''' Copies every column of an info profile association row into a new detached instance. The
        ''' caller then overwrites the key columns.
        ''' </summary>
        Private Function GetShallowCopyRndvRtIp(aRndvRtIp As RndvRtIp) As RndvRtIp

            Return New RndvRtIp() With {
                                        .RT = aRndvRtIp.RT,
                                        .VERSION = aRndvRtIp.VERSION,
                                        .IP = aRndvRtIp.IP,
                                        .IP_VERSION = aRndvRtIp.IP_VERSION,
                                        .SEQ = aRndvRtIp.SEQ,
                                        .IS_PROTECTED = aRndvRtIp.IS_PROTECTED,
                                        .HIDDEN = aRndvRtIp.HIDDEN,
                                        .FREQ_TP = aRndvRtIp.FREQ_TP,
                                        .FREQ_VAL = aRndvRtIp.FREQ_VAL,
                                        .FREQ_UNIT = aRndvRtIp.FREQ_UNIT,
                                        .INVERT_FREQ = aRndvRtIp.INVERT_FREQ,
                                        .LAST_SCHED = aRndvRtIp.LAST_SCHED,
                                        .LAST_CNT = aRndvRtIp.LAST_CNT,
                                        .LAST_VAL = aRndvRtIp.LAST_VAL,
                                        .INHERIT_AU = aRndvRtIp.INHERIT_AU,
                                        .POSITION = aRndvRtIp.POSITION
                                       }
        End Function

        ''' <summary>
        ''' Field-by-field copy of a sample type association row, including planning and delay
        ''' columns. The caller replaces RT, VERSION, ST and ST_VERSION.
        ''' </summary>
        Private Function GetShallowCopyRndvRtSt(aRndvRtSt As RndvRtSt) As RndvRtSt
            Return New RndvRtSt() With {
                                        .RT = aRndvRtSt.RT,
                                        .VERSION = aRndvRtSt.VERSION,
                                        .ST = aRndvRtSt.ST,
                                        .ST_VERSION = aRndvRtSt.ST_VERSION,
                                        .SEQ = aRndvRtSt.SEQ,
                                        .FREQ_TP = aRndvRtSt.FREQ_TP,
                                        .FREQ_VAL = aRndvRtSt.FREQ_VAL,
                                        .FREQ_UNIT = aRndvRtSt.FREQ_UNIT,
                                        .INVERT_FREQ = aRndvRtSt.INVERT_FREQ,
                                        .LAST_SCHED = aRndvRtSt.LAST_SCHED,
                                        .LAST_CNT = aRndvRtSt.LAST_CNT,
                                        .LAST_VAL = aRndvRtSt.LAST_VAL,
                                        .INHERIT_AU = aRndvRtSt.INHERIT_AU,
                                        .NR_PLANNED_SC = aRndvRtSt.NR_PLANNED_SC,
                                        .DELAY = aRndvRtSt.DELAY,
                                        .DELAY_UNIT = aRndvRtSt.DELAY_UNIT,
                                        .POSITION = aRndvRtSt.POSITION
                                       }
        End Function

        ''' <summary>
        ''' Field-by-field copy of a parent-to-child request type row. The caller replaces RT,
        ''' VERSION, RT_CHILD and RT_CHILD_VERSION.
        ''' </summary>
        Private Function GetShallowCopyRndvRtRt(aRndvRtRt As RndvRtRt) As RndvRtRt
            Return New RndvRtRt() With {
                                        .RT = aRndvRtRt.RT,
                                        .VERSION = aRndvRtRt.VERSION,
                                        .RT_CHILD = aRndvRtRt.RT_CHILD,
                                        .RT_CHILD_VERSION = aRndvRtRt.RT_CHILD_VERSION,
                                        .SEQ = aRndvRtRt.SEQ,
                                        .FREQ_TP = aRndvRtRt.FREQ_TP,
                                        .FREQ_VAL = aRndvRtRt.FREQ_VAL,
                                        .FREQ_UNIT = aRndvRtRt.FREQ_UNIT,
                                        .INVERT_FREQ = aRndvRtRt.INVERT_FREQ,
                                        .LAST_SCHED = aRndvRtRt.LAST_SCHED,
                                        .LAST_CNT = aRndvRtRt.LAST_CNT,
                                        .LAST_VAL = aRndvRtRt.LAST_VAL,
                                        .INHERIT_AU = aRndvRtRt.INHERIT_AU,
                                        .NR_PLANNED_RQ = aRndvRtRt.NR_PLANNED_RQ,
                                        .DELAY = aRndvRtRt.DELAY,
                                        .DELAY_UNIT = aRndvRtRt.DELAY_UNIT,
                                        .RQ_UC = aRndvRtRt.RQ_UC
                                       }
        End Function

#End Region

#Region "Transfer Attribute by Value related entities"

        ''' <summary>
        ''' Builds the target attribute-value row under an info profile from one tuple. Item1
        ''' supplies the target profile key, Item2 the target attribute key, and Item3 the source
        ''' sequence numbers and value. Each version keeps -1 or takes the matching object's target
        ''' version.
        ''' </summary>
        Private Sub TransferRtIpAuAssociations(aTuple As Tuple(Of IpTransferObject, AuTransferObject, RndvRtIpAu))
            Dim lNewRtIpAu As New RndvRtIpAu() With {
                .RT = NewTargetObjectToTransfer.RT,
                .VERSION = NewTargetObjectToTransfer.VERSION,
                .IP = aTuple.Item1.NewTargetObjectToTransfer.IP,
                .IP_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.IP_VERSION = -1, -1, aTuple.Item1.NewTargetObjectToTransfer.VERSION), System.Globalization.CultureInfo.InvariantCulture),
                .SEQ = aTuple.Item3.SEQ,
                .AU = aTuple.Item2.NewTargetObjectToTransfer.AU,
                .AU_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.AU_VERSION = -1, -1, aTuple.Item2.NewTargetObjectToTransfer.VERSION), System.Globalization.CultureInfo.InvariantCulture),
                .AUSEQ = aTuple.Item3.AUSEQ,
                .VALUE = aTuple.Item3.VALUE
            }
            TargetUnitOfWork.RequestTypeInfoProfileAttributes.Create(lNewRtIpAu)
            ' Language entities are copied from the source row to the new row after the row is
            ' created.
            TransferLanguageEntities(aTuple.Item3, lNewRtIpAu)
        End Sub

        ''' <summary>
        ''' Sample type variant of the attribute-value rebuild. It uses If rather than IIf, so only
        ''' the chosen branch is evaluated.
        ''' </summary>
        Private Sub TransferRtStAuAssociations(aTuple As Tuple(Of StTransferObject, AuTransferObject, RndvRtStAu))
            Dim lNewRtStAu As New RndvRtStAu() With
            {
                .RT = NewTargetObjectToTransfer.RT,
                .VERSION = NewTargetObjectToTransfer.VERSION,
                .ST = aTuple.Item1.NewTargetObjectToTransfer.ST,
                .ST_VERSION = If(aTuple.Item3.ST_VERSION = -1, -1, aTuple.Item1.NewTargetObjectToTransfer.VERSION),
                .SEQ = aTuple.Item3.SEQ,
                .AU = aTuple.Item2.NewTargetObjectToTransfer.AU,
                .AU_VERSION = If(aTuple.Item3.AU_VERSION = -1, -1, aTuple.Item2.NewTargetObjectToTransfer.VERSION),
                .AUSEQ = aTuple.Item3.AUSEQ,
                .VALUE = aTuple.Item3.VALUE
            }
            TargetUnitOfWork.RequestTypeSampleTypeAttributes.Create(lNewRtStAu)
            TransferLanguageEntities(aTuple.Item3, lNewRtStAu)
        End Sub

        ''' <summary>
        ''' Child request type variant of the attribute-value rebuild. RT_CHILD comes from the
        ''' child's target row, and the -1 rule applies to both the child and attribute versions.
        ''' </summary>
        Private Sub TransferRtRtAuAssociations(aTuple As Tuple(Of RtTransferObject, AuTransferObject, RndvRtRtAu))
            Dim lNewRtRtAu As New RndvRtRtAu() With {
                .RT = NewTargetObjectToTransfer.RT,
                .VERSION = NewTargetObjectToTransfer.VERSION,
                .RT_CHILD = aTuple.Item1.NewTargetObjectToTransfer.RT,
                .RT_CHILD_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.RT_CHILD_VERSION = -1, -1, aTuple.Item1.NewTargetObjectToTransfer.VERSION), System.Globalization.CultureInfo.InvariantCulture),
                .SEQ = aTuple.Item3.SEQ,
                .AU = aTuple.Item2.NewTargetObjectToTransfer.AU,
                .AU_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.AU_VERSION = -1, -1, aTuple.Item2.NewTargetObjectToTransfer.VERSION), System.Globalization.CultureInfo.InvariantCulture),
                .AUSEQ = aTuple.Item3.AUSEQ,
                .VALUE = aTuple.Item3.VALUE
            }
            TargetUnitOfWork.RequestTypeRequestAttributes.Create(lNewRtRtAu)
            TransferLanguageEntities(aTuple.Item3, lNewRtRtAu)
        End Sub

#End Region

#Region "Transfer related tables"

        ''' <summary>
        ''' Copies the request type class named by RT_CL. Class rows are matched by the RT_CL text
        ''' in both databases. If the source has no such class, nothing happens.
        ''' </summary>
        Private Sub TransferRtCl()
            Dim lRtClFromSource As RndvRtCl = SourceUnitOfWork.RequestTypeClass.Read().FirstOrDefault(Function(x) x.RT_CL = ObjectFromSourceDB.RT_CL)
            If lRtClFromSource IsNot Nothing Then
                Dim lRtClFromTarget As RndvRtCl = TargetUnitOfWork.RequestTypeClass.Read().FirstOrDefault(Function(x) x.RT_CL = lRtClFromSource.RT_CL)
                If lRtClFromTarget Is Nothing Then
                    CreateNewRtClInTargetDB(lRtClFromSource)
                Else
                    UpdateRtClInTargetDB(lRtClFromSource, lRtClFromTarget)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Creates the class in the target, marks it as transferred, and copies its language
        ''' entities. It also adds a life-cycle type row whose value is the class name and whose id
        ''' comes from the target sequence.
        ''' </summary>
        Private Sub CreateNewRtClInTargetDB(lRtClFromSource As RndvRtCl)
            Dim lRtClToTransfer As New RndvRtCl() With {
                                                        .RT_CL = lRtClFromSource.RT_CL,
                                                        .DESCRIPTION = lRtClFromSource.DESCRIPTION,
                                                        .LAST_MODIFIED = lRtClFromSource.LAST_MODIFIED,
                                                        .TRANSFERRED = NullableBool.True
                    }
            TargetUnitOfWork.RequestTypeClass.Create(lRtClToTransfer)

            'Transfer related language entities
            TransferLanguageEntities(lRtClFromSource, lRtClToTransfer)

            Dim lRtClLcType As New RndvLcType() With {
                                                    .LCTYPE = TargetUnitOfWork.GetSequence(Of RndvLcType),
                                                    .LCTYPE_VALUE = lRtClFromSource.RT_CL,
                                                    .TRANSFERRED = NullableBool.True
                    }
            TargetUnitOfWork.LifeCycleTypeRepository.Create(lRtClLcType)

        End Sub
        ''' <summary>
        ''' Updates a class that already exists in the target. Nothing happens unless both rows have
        ''' LAST_MODIFIED.
        ''' </summary>
        Private Sub UpdateRtClInTargetDB(aRtClFromSource As RndvRtCl, aRtClFromTarget As RndvRtCl)
            'Update
            If aRtClFromSource.LAST_MODIFIED.HasValue AndAlso
               aRtClFromTarget.LAST_MODIFIED.HasValue Then

                ' Any difference in the timestamps triggers the update, so an older source
                ' timestamp also overwrites the target. The comparison uses DateTimeOffset, so
                ' equal instants in different offsets count as unchanged.
                Dim lLastModifiedCompare As Integer = DateTimeOffset.Compare(aRtClFromSource.LAST_MODIFIED.Value, aRtClFromTarget.LAST_MODIFIED.Value)
                ' Only target classes flagged as transferred are overwritten. A class created
                ' directly in the target makes the transfer fail with an error naming the class.
                If CType(aRtClFromTarget.TRANSFERRED, NullableBool) = NullableBool.True Then
                    If lLastModifiedCompare <> 0 Then
                        aRtClFromTarget.DESCRIPTION = aRtClFromSource.DESCRIPTION
                        aRtClFromTarget.LAST_MODIFIED = aRtClFromSource.LAST_MODIFIED
                        aRtClFromTarget.TRANSFERRED = NullableBool.True

                        TargetUnitOfWork.RequestTypeClass.Update(aRtClFromTarget)

                        'Update related entities
                        UpdateLanguageEntities(aRtClFromSource, aRtClFromTarget)

                    End If
                Else
                    ' The DTO is built only to format the class identity for the log and exception
                    ' messages.
                    Dim lSyncObjectDTO As New SyncObjectDTO With
                        {
                            .ShortDescription = aRtClFromTarget.RT_CL,
                            .Type = ObjectType.RequestTemplateClass
                            }
                    Logger.Instance.ErrorFormat("{0} is not transferable because target object is not a transferred object.", lSyncObjectDTO.GetIdentityInformation)
                    Throw New SynchronizationException("{0} is not transferable because target object is not a transferred object.", lSyncObjectDTO.GetIdentityInformation)
                End If
            End If
        End Sub

#End Region
    End Class
End Namespace
