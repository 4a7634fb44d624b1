' Copies one RndvRt row and its dependants from a source unit of work into a target unit of work,
' building on GenericTransferObjectWithversioning. CheckIfMustBeTransfered decides whether the row
' needs transferring and, through ContextExistsInTargetDb, sets the TargetPpContextId that
' SetSpecificEntityProperties later writes into CONTEXT. GetAssociatedTransferObjects builds
' dependant transfer objects for Au, Ip, St, child Rt, Lo and LoType rows, and records tuples for
' attribute links that hang off Ip, St and child Rt links. TransferAssociations then writes the
' link rows into the target, using each dependant's NewTargetObjectToTransfer, and refuses to run
' until the collection step has set GetAssociationsInvoked. Scheduling counters on the main row
' and on its links keep their target values only when the frequency settings are unchanged;
' otherwise they restart.
Imports System.Globalization
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF

Namespace TransferObjects
    ''' <summary>
    ''' R53 Transfer Object for synchronization of Request Type and all of it's dependancies
    ''' </summary>
    Public Class RtTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvRt, RndvRtHs)

        ''' <summary>
        ''' Set to True only at the end of GetAssociatedTransferObjects. TransferAssociations throws
        ''' a SynchronizationException while it is False, so link rows cannot be written from
        ''' association lists that were never filled.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean

        ''' <summary>
        ''' Holds AuTransferObject entries. Direct links are deduplicated by
        ''' AttributeDefinitionComparer, and the Ip, St and child Rt attribute helpers reuse an
        ''' entry with the same SHORT_DESC and VERSION. TransferAssociations casts every entry to
        ''' AuTransferObject.
        ''' </summary>
        Protected Overridable Property AssociatedAttributes As List(Of ITransferObject)

        ''' <summary>
        ''' Holds one IpTransferObject for each distinct Ip under InfoProfileComparer.
        ''' TransferAssociations casts each entry to IpTransferObject.
        ''' </summary>
        Protected Overridable Property AssociatedInfoProfiles As List(Of ITransferObject)

        ''' <summary>
        ''' Each tuple joins the owning IpTransferObject and the shared AuTransferObject to the
        ''' source RndvRtIpAu row. SEQ, AUSEQ, VALUE and any -1 versions are taken from that row
        ''' when the target link row is built.
        ''' </summary>
        Protected Overridable Property AssociatedInfoProfileAttributes As List(Of Tuple(Of IpTransferObject, AuTransferObject, RndvRtIpAu))

        ''' <summary>
        ''' Holds one StTransferObject for each distinct St under SampleTypeComparer.
        ''' </summary>
        Protected Overridable Property AssociatedSampleTypes As List(Of ITransferObject)

        ''' <summary>
        ''' Same shape as the Ip tuples: the owning St object, the shared Au object and the source
        ''' RndvRtStAu row.
        ''' </summary>
        Protected Overridable Property AssociatedSampleTypeAttributes As List(Of Tuple(Of StTransferObject, AuTransferObject, RndvRtStAu))

        ''' <summary>
        ''' Holds one child RtTransferObject for each distinct child under RequestTypeComparer. The
        ''' children are read from the source RequestTypeRequests repository, not from a navigation
        ''' collection.
        ''' </summary>
        Protected Overridable Property AssociatedRequestTypes As List(Of ITransferObject)

        ''' <summary>
        ''' Same shape as the Ip tuples: the child Rt object, the shared Au object and the source
        ''' RndvRtRtAu row.
        ''' </summary>
        Protected Overridable Property AssociatedRequestTypeAttributes As List(Of Tuple(Of RtTransferObject, AuTransferObject, RndvRtRtAu))

        ''' <summary>
        ''' Holds LoTransferObject entries for RndvRtLo links whose LO has a value.
        ''' </summary>
        Protected Overridable Property AssociatedLocations As List(Of ITransferObject)

        ''' <summary>
        ''' Holds LoTypeTransferObject entries for RndvRtLo links whose LO is Nothing. Together with
        ''' AssociatedLocations this splits every RndvRtLo link into exactly one of the two transfer
        ''' paths.
        ''' </summary>
        Protected Overridable Property AssociatedLocationTypesWithoutLocation As List(Of ITransferObject)

        ''' <summary>
        ''' Gives the base class the target unit of work's RequestTypeHistoryRepository for RndvRtHs
        ''' rows.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As Model.Repo.Interfaces.IRepository(Of RndvRtHs)
            Get
                Return Me.TargetUnitOfWork.RequestTypeHistoryRepository
            End Get
        End Property

        ''' <summary>
        ''' Gives the base class the target unit of work's RequestTypeRepository for RndvRt rows.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectRepository As Model.Repo.Interfaces.IRepository(Of RndvRt)
            Get
                Return Me.TargetUnitOfWork.RequestTypeRepository
            End Get
        End Property

        ''' <summary>
        ''' Passes every dependency to the base and starts each association list empty. The
        ''' collectors and TransferAssociations add to and loop over these lists without null
        ''' checks.
        ''' </summary>
        Public Sub New(aSourceSyncObjectDTO As BusinessLayer.Interfaces.Model.SyncObjectDTO, aSourceUoW As Model.Repo.Interfaces.IUnitOfWork, aTargetUoW As Model.Repo.Interfaces.IUnitOfWork, aSyncCommon As Interfaces.ISyncCommon, aStatusModifierApi As Interfaces.IStatusModifierApi, aLanguageEntityTransferer As Interfaces.ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
            AssociatedAttributes = New List(Of ITransferObject)
            AssociatedInfoProfiles = New List(Of ITransferObject)
            AssociatedInfoProfileAttributes = New List(Of Tuple(Of IpTransferObject, AuTransferObject, RndvRtIpAu))
            AssociatedSampleTypes = New List(Of ITransferObject)
            AssociatedSampleTypeAttributes = New List(Of Tuple(Of StTransferObject, AuTransferObject, RndvRtStAu))
            AssociatedRequestTypes = New List(Of ITransferObject)
            AssociatedRequestTypeAttributes = New List(Of Tuple(Of RtTransferObject, AuTransferObject, RndvRtRtAu))
            AssociatedLocations = New List(Of ITransferObject)
            AssociatedLocationTypesWithoutLocation = New List(Of ITransferObject)
        End Sub

        ''' <summary>
        ''' Used by GetAssociatedRequestTypes to wrap a child RndvRt. It builds the SyncObjectDTO
        ''' from the entity's SHORT_DESC and VERSION with ObjectType.RequestType, so the base sees a
        ''' child in the same way as a DTO-driven object.
        ''' </summary>
        Public Sub New(aEntity As RndvRt, aSourceUoW As Model.Repo.Interfaces.IUnitOfWork, aTargetUoW As Model.Repo.Interfaces.IUnitOfWork, aSyncCommon As Interfaces.ISyncCommon, aStatusModifierApi As Interfaces.IStatusModifierApi, aLanguageEntityTransferer As Interfaces.ILanguageEntityTransferer)
            MyBase.New(
                New BusinessLayer.Interfaces.Model.SyncObjectDTO With {
                    .ShortDescription = aEntity.SHORT_DESC,
                    .Type = ObjectType.RequestType,
                    .Version = aEntity.VERSION},
                aSourceUoW,
                aTargetUoW,
                aSyncCommon,
                aStatusModifierApi,
                aLanguageEntityTransferer)
            AssociatedAttributes = New List(Of ITransferObject)
            AssociatedInfoProfiles = New List(Of ITransferObject)
            AssociatedInfoProfileAttributes = New List(Of Tuple(Of IpTransferObject, AuTransferObject, RndvRtIpAu))
            AssociatedSampleTypes = New List(Of ITransferObject)
            AssociatedSampleTypeAttributes = New List(Of Tuple(Of StTransferObject, AuTransferObject, RndvRtStAu))
            AssociatedRequestTypes = New List(Of ITransferObject)
            AssociatedRequestTypeAttributes = New List(Of Tuple(Of RtTransferObject, AuTransferObject, RndvRtRtAu))
            AssociatedLocations = New List(Of ITransferObject)
            AssociatedLocationTypesWithoutLocation = New List(Of ITransferObject)
        End Sub

        ''' <summary>
        ''' Runs the base parameterless constructor implicitly and only creates the empty lists.
        ''' Units of work and helpers are not assigned on this path.
        ''' </summary>
        Public Sub New()
            AssociatedAttributes = New List(Of ITransferObject)
            AssociatedInfoProfiles = New List(Of ITransferObject)
            AssociatedInfoProfileAttributes = New List(Of Tuple(Of IpTransferObject, AuTransferObject, RndvRtIpAu))
            AssociatedSampleTypes = New List(Of ITransferObject)
            AssociatedSampleTypeAttributes = New List(Of Tuple(Of StTransferObject, AuTransferObject, RndvRtStAu))
            AssociatedRequestTypes = New List(Of ITransferObject)
            AssociatedRequestTypeAttributes = New List(Of Tuple(Of RtTransferObject, AuTransferObject, RndvRtRtAu))
            AssociatedLocations = New List(Of ITransferObject)
            AssociatedLocationTypesWithoutLocation = New List(Of ITransferObject)
        End Sub

        ''' <summary>
        ''' Copies every scalar column of the source row into a new RndvRt. No association
        ''' collections such as RndvRtIp or RndvRtSt are carried over, so the copy holds no links;
        ''' links are written later by TransferAssociations.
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
        ''' Overload that receives a newly assigned id: RT takes aID. CONTEXT takes
        ''' TargetPpContextId, which ContextExistsInTargetDb sets during CheckIfMustBeTransfered, so
        ''' that check has to run first or CONTEXT receives whatever the field already held.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvRt, ByVal aID As Decimal)
            aTargetEntity.RT = aID
            'set Context of target object to context of the source
            aTargetEntity.CONTEXT = Me.TargetPpContextId
            ' LAST_SCHED, LAST_CNT and LAST_VAL are recomputed against the existing target row
            ' rather than taken from the source.
            SetRtAssignmentFrequencyProperties(aTargetEntity)
        End Sub

        ''' <summary>
        ''' Overload that keeps the source RT id in the target. It maps the context and recomputes
        ''' the frequency counters in the same way as the id overload.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvRt, ByVal aSourceEntity As RndvRt)
            aTargetEntity.RT = aSourceEntity.RT
            'set Context of target object to context of the source
            aTargetEntity.CONTEXT = Me.TargetPpContextId
            SetRtAssignmentFrequencyProperties(aTargetEntity)
        End Sub

        ''' <summary>
        ''' The history row is keyed by the target row's RT and VERSION, and WHAT receives the
        ''' description text of What.RT_created_R53.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(ByVal aTargetEntity As RndvRt,
                                                                   ByVal aTargetHistoryEntity As RndvRtHs)
            aTargetHistoryEntity.RT = aTargetEntity.RT
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.WHAT = What.RT_created_R53.GetDescription
        End Sub

        ''' <summary>
        ''' The order matters. The Ip, St and child Rt collectors add Au objects to
        ''' AssociatedAttributes through their attribute helpers, so AssociatedAttributes is
        ''' appended only after all six collectors have finished. The lists are not cleared here, so
        ''' each call appends its entries again.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            GetAssociatedAttributes()
            GetAssociatedInfoProfiles()
            GetAssociatedSampleTypes()
            GetAssociatedRequestTypes()
            GetAssociatedLocations()
            GetAssociatedLocationTypesWithoutLocation()
            ' The combined list is ordered: Au objects first, then Ip, St, child Rt, Lo and LoType
            ' objects.
            Me.AssociatedTransferObjects.AddRange(AssociatedAttributes)
            Me.AssociatedTransferObjects.AddRange(AssociatedInfoProfiles)
            Me.AssociatedTransferObjects.AddRange(AssociatedSampleTypes)
            Me.AssociatedTransferObjects.AddRange(AssociatedRequestTypes)
            Me.AssociatedTransferObjects.AddRange(AssociatedLocations)
            Me.AssociatedTransferObjects.AddRange(AssociatedLocationTypesWithoutLocation)
            GetAssociationsInvoked = True
            Return Me.AssociatedTransferObjects
        End Function

        ''' <summary>
        ''' Builds each target link row from the NewTargetObjectToTransfer of this object and of its
        ''' dependants, so every one of them must already have that value set, either by its own
        ''' transfer or by the skip path in CheckIfMustBeTransfered. Each loop casts its entries to
        ''' one concrete type, so an entry of another type throws InvalidCastException.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()
            If Not GetAssociationsInvoked Then
                Common.Logger.Instance.Error("Association transfer can not execute without getting associations.")
                Throw New Exceptions.SynchronizationException("Association transfer can not execute without getting associations.")
            End If
            ' Direct Au links come first. Ip, St and child Rt links are each written before their
            ' attribute-link tuples.
            For Each lAttribute As AuTransferObject In AssociatedAttributes
                TransferRtAuAssociation(lAttribute)
            Next
            For Each lInfoProfile As IpTransferObject In AssociatedInfoProfiles
                TransferRtIpAssociation(lInfoProfile)
            Next
            For Each lIpParameterTuple As Tuple(Of IpTransferObject, AuTransferObject, RndvRtIpAu) In AssociatedInfoProfileAttributes
                TransferRtIpAuAssociations(lIpParameterTuple)
            Next
            For Each lSampleType As StTransferObject In AssociatedSampleTypes
                TransferRtStAssociation(lSampleType)
            Next
            For Each lStParameterTuple As Tuple(Of StTransferObject, AuTransferObject, RndvRtStAu) In AssociatedSampleTypeAttributes
                TransferRtStAuAssociations(lStParameterTuple)
            Next
            For Each lRequestType As RtTransferObject In AssociatedRequestTypes
                TransferRtRtAssociation(lRequestType)
            Next
            For Each lRequestTypeParameterSet As Tuple(Of RtTransferObject, AuTransferObject, RndvRtRtAu) In AssociatedRequestTypeAttributes
                TransferRtRtAuAssociations(lRequestTypeParameterSet)
            Next

            ' Links that name a concrete location are written here; links that carry only a
            ' location type go through the next loop.
            For Each lLocation As LoTransferObject In AssociatedLocations
                TransferRtLoAssociation(lLocation)
            Next

            For Each lLocationType As LoTypeTransferObject In AssociatedLocationTypesWithoutLocation
                TransferRtLoTypeAssociation(lLocationType)
            Next

        End Sub

        ''' <summary>
        ''' The RndvRtCl class row is the only related data transferred for this type.
        ''' </summary>
        Protected Overrides Sub TransferRelatedData()
            TransferRtCl()
        End Sub

        ''' <summary>
        ''' Reads the source access-right rows that have the same RT and VERSION and converts them
        ''' with GetAccessRightsFromList. When there are none, EventDetails becomes an empty array,
        ''' not Nothing.
        ''' </summary>
        Protected Overrides Sub GetAccessRights(aSourceEntity As RndvRt)
            Dim lEvents As New List(Of Global.RnD.Common.Utilities.CustomKeyValuePair(Of String, Object))
            Dim lRTAccessRights = Me.SourceUnitOfWork.RequestTypeAccessRights.Read.Where(Function(x) x.RT = aSourceEntity.RT AndAlso x.VERSION = aSourceEntity.VERSION)
            If lRTAccessRights IsNot Nothing AndAlso lRTAccessRights.Count > 0 Then
                lEvents = GetAccessRightsFromList(lRTAccessRights)
            End If
            Me.EventDetails = lEvents.ToArray
        End Sub

        ''' <summary>
        ''' Sets scope for SetSpecificEntityProperties method
        ''' </summary>
        ''' <param name="aTransferObject">RtTransferObject for retrieving new target representative of target object to transfer</param>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            ' DirectCast throws InvalidCastException when the argument is not an RtTransferObject.
            ' Otherwise this object takes over the other object's target row.
            NewTargetObjectToTransfer = DirectCast(aTransferObject, RtTransferObject).NewTargetObjectToTransfer
        End Sub

        ''' <summary>
        ''' Asks SyncCommon.LifeCycleExists whether the RQ_LC and RQ_LC_VERSION pair exists in the
        ''' target. Only when it does not is the source life cycle row read, and then only to put
        ''' its NAME into the logged and thrown message.
        ''' </summary>
        Protected Overrides Sub OperationalLifecycleExists()
            If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.RQ_LC, ObjectFromSourceDB.RQ_LC_VERSION) Then
                ' Reading .Value on RQ_LC and RQ_LC_VERSION throws InvalidOperationException if
                ' either of them is Nothing.
                Dim lRequiredLC = SourceUnitOfWork.LifeCycleRepository.Read.Where(Function(x) x.LC = ObjectFromSourceDB.RQ_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.RQ_LC_VERSION.Value).FirstOrDefault
                Common.Logger.Instance.ErrorFormat(String.Format("{0} is not transferable: Required Life-cycle with short description = {1} and version = {2} does not exist on the target database.", SourceSyncObjectDTO.GetIdentityInformation, lRequiredLC.NAME, ObjectFromSourceDB.RQ_LC_VERSION))
                Throw New SynchronizationException(String.Format("{0} is not transferable: Required Life-cycle with short description = {1} and version = {2} does not exist on the target database.", SourceSyncObjectDTO.GetIdentityInformation, lRequiredLC.NAME, ObjectFromSourceDB.RQ_LC_VERSION))
            End If
        End Sub

        ''' <summary>
        ''' Replaces the RQ_LC and RQ_LC_VERSION pair with the LC and VERSION of the life cycle that
        ''' SyncCommon.ResolveTargetLifeCycle finds in the target. When nothing is found, both
        ''' become Nothing together, so the pair never mixes a source value with a target value.
        ''' </summary>
        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvRt)
            Dim lTargetLifeCycle = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.RQ_LC, aObjectFromSourceDB.RQ_LC_VERSION)
            aObjectFromSourceDB.RQ_LC = If(lTargetLifeCycle IsNot Nothing, CType(lTargetLifeCycle.LC, Decimal?), Nothing)
            aObjectFromSourceDB.RQ_LC_VERSION = If(lTargetLifeCycle IsNot Nothing, CType(lTargetLifeCycle.VERSION, Decimal?), Nothing)
        End Sub

        Private Sub GetAssociatedAttributes()
            ' The set is built by the HashSet under AttributeDefinitionComparer, so the Au rows
            ' are unique by that comparer before any transfer object is created.
            Dim lAssociatedRndvAu = GetSetOfAssociatedRndvAu()
            For Each lAttributeDefinition As RndvAu In lAssociatedRndvAu
                Me.AssociatedAttributes.Add(New AuTransferObject(lAttributeDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
            Next
        End Sub

        Private Sub GetAssociatedLocations()
            Dim lAssociatedRndvLo = GetSetOfAssociatedRndvLo()
            For Each lLocationDefinition As RndvLo In lAssociatedRndvLo
                ' LoTransferObject receives no StatusModifierApi, unlike the Au, Ip, St and Rt
                ' transfer objects.
                Me.AssociatedLocations.Add(New LoTransferObject(lLocationDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' Only links with a concrete LO are resolved through SyncCommon.GetLocationByAssocId.
        ''' LocationDefinitionComparer makes Add ignore a location already in the set, so two links
        ''' to one location give one LoTransferObject.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvLo() As HashSet(Of RndvLo)
            Dim lAssociatedRndvLoSet As New HashSet(Of RndvLo)(New LocationDefinitionComparer)
            For Each lRtLoAssociation As RndvRtLo In ObjectFromSourceDB.RndvRtLo
                If lRtLoAssociation.LO.HasValue Then
                    Dim lLocation As RndvLo = SyncCommon.GetLocationByAssocId(SourceUnitOfWork, lRtLoAssociation.LO.Value)
                    lAssociatedRndvLoSet.Add(lLocation)
                End If
            Next
            Return lAssociatedRndvLoSet
        End Function

        Private Sub GetAssociatedLocationTypesWithoutLocation()
            Dim lAssociatedRndvLoTypeWithoutLoSet = GetSetOfAssociatedRndvLoType()
            For Each lLoTypeDefinition As RndvLoType In lAssociatedRndvLoTypeWithoutLoSet
                Me.AssociatedLocationTypesWithoutLocation.Add(New LoTypeTransferObject(lLoTypeDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' This is the mirror of GetSetOfAssociatedRndvLo. Only links with LO = Nothing are used,
        ''' and each one is resolved from its LO_TYPE through SyncCommon.GetLocationTypeByAssocId
        ''' and deduplicated by LocationTypeDefinitionComparer.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvLoType() As HashSet(Of RndvLoType)
            Dim lAssociatedRndvLoTypeSet As New HashSet(Of RndvLoType)(New LocationTypeDefinitionComparer)
            For Each lRtLoAssociation As RndvRtLo In ObjectFromSourceDB.RndvRtLo
                If Not lRtLoAssociation.LO.HasValue Then
                    Dim lLocationType As RndvLoType = SyncCommon.GetLocationTypeByAssocId(SourceUnitOfWork, lRtLoAssociation.LO_TYPE)
                    lAssociatedRndvLoTypeSet.Add(lLocationType)
                End If
            Next
            Return lAssociatedRndvLoTypeSet
        End Function

        ''' <summary>
        ''' Resolves each RndvRtAu link to its RndvAu through the link's AU and AU_VERSION. Two
        ''' links that resolve to rows equal under AttributeDefinitionComparer produce a single set
        ''' entry.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
            Dim lAssociatedRndvAuSet As New HashSet(Of RndvAu)(New AttributeDefinitionComparer)
            For Each lRtAuAssociation As RndvRtAu In ObjectFromSourceDB.RndvRtAu
                Dim lAttribute As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRtAuAssociation.AU, lRtAuAssociation.AU_VERSION)
                lAssociatedRndvAuSet.Add(lAttribute)
            Next
            Return lAssociatedRndvAuSet
        End Function

        ''' <summary>
        ''' Collects the attribute links that hang off one RndvRtIp link and records a tuple for
        ''' each. The query matches RT, VERSION, IP and IP_VERSION exactly, and IP_VERSION.Value
        ''' throws InvalidOperationException if the link's IP_VERSION is Nothing. ToArray runs the
        ''' query once, before the loop.
        ''' </summary>
        Private Sub GetAssociatedInfoProfileAttributes(ByVal aRndvRtIp As RndvRtIp, ByVal aIpTransferObject As IpTransferObject)
            Dim lAttributes = SourceUnitOfWork.RequestTypeInfoProfileAttributes.Read.Where(Function(x) x.RT = aRndvRtIp.RT AndAlso x.VERSION = aRndvRtIp.VERSION AndAlso x.IP = aRndvRtIp.IP AndAlso x.IP_VERSION = aRndvRtIp.IP_VERSION.Value).ToArray
            Dim lAssociatedRndvAu As New List(Of RndvAu)
            For Each lRtIpAu As RndvRtIpAu In lAttributes
                Dim lRndvAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRtIpAu.AU, lRtIpAu.AU_VERSION)
                Dim lAuTransferObject = New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                ' Reuses an Au object already in AssociatedAttributes when its DTO short
                ' description and version match this attribute's SHORT_DESC and VERSION. Otherwise
                ' it adds the new object, so the tuple refers to the same instance that is
                ' returned for transfer and that receives a NewTargetObjectToTransfer.
                If Not AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION) Then
                    AssociatedAttributes.Add(lAuTransferObject)
                Else
                    lAuTransferObject = DirectCast(AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION).First, AuTransferObject)
                End If
                ' One tuple is added for every RndvRtIpAu row, so two rows pointing at the same Au
                ' give two tuples that share one AuTransferObject.
                AssociatedInfoProfileAttributes.Add(New Tuple(Of IpTransferObject, AuTransferObject, RndvRtIpAu)(aIpTransferObject, lAuTransferObject, lRtIpAu))
                lAssociatedRndvAu.Add(lRndvAu)
            Next
        End Sub
        ''' <summary>
        ''' Same steps as GetAssociatedInfoProfileAttributes for an RndvRtSt link, matching RT,
        ''' VERSION, ST and ST_VERSION.Value, and recording tuples in
        ''' AssociatedSampleTypeAttributes.
        ''' </summary>
        Private Sub GetAssociatedSampleTypeAttributes(ByVal aRndvRtSt As RndvRtSt, ByVal aStTransferObject As StTransferObject)
            Dim lAttributes = SourceUnitOfWork.RequestTypeSampleTypeAttributes.Read.Where(Function(x) x.RT = aRndvRtSt.RT AndAlso x.VERSION = aRndvRtSt.VERSION AndAlso x.ST = aRndvRtSt.ST AndAlso x.ST_VERSION = aRndvRtSt.ST_VERSION.Value).ToArray
            Dim lAssociatedRndvAu As New List(Of RndvAu)
            For Each lRtStAu As RndvRtStAu In lAttributes
                Dim lRndvAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRtStAu.AU, lRtStAu.AU_VERSION)
                Dim lAuTransferObject = New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                If Not AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION) Then
                    AssociatedAttributes.Add(lAuTransferObject)
                Else
                    lAuTransferObject = DirectCast(AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION).First, AuTransferObject)
                End If
                AssociatedSampleTypeAttributes.Add(New Tuple(Of StTransferObject, AuTransferObject, RndvRtStAu)(aStTransferObject, lAuTransferObject, lRtStAu))
                lAssociatedRndvAu.Add(lRndvAu)
            Next
        End Sub
        ''' <summary>
        ''' Same steps for a child link, matching RT, VERSION, RT_CHILD and RT_CHILD_VERSION.Value
        ''' in the source RequestTypeRequestAttributes, and recording tuples in
        ''' AssociatedRequestTypeAttributes.
        ''' </summary>
        Private Sub GetAssociatedRequestTypeAttributes(ByVal aRndvRtRt As RndvRtRt, ByVal aRtTransferObject As RtTransferObject)
            Dim lAttributes = SourceUnitOfWork.RequestTypeRequestAttributes.Read.Where(Function(x) x.RT = aRndvRtRt.RT AndAlso x.VERSION = aRndvRtRt.VERSION AndAlso x.RT_CHILD = aRndvRtRt.RT_CHILD AndAlso x.RT_CHILD_VERSION = aRndvRtRt.RT_CHILD_VERSION.Value).ToArray
            Dim lAssociatedRndvAu As New List(Of RndvAu)
            For Each lRtRtAu As RndvRtRtAu In lAttributes
                Dim lRndvAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRtRtAu.AU, lRtRtAu.AU_VERSION)
                Dim lAuTransferObject = New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                If Not AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION) Then
                    AssociatedAttributes.Add(lAuTransferObject)
                Else
                    lAuTransferObject = DirectCast(AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION).First, AuTransferObject)
                End If
                AssociatedRequestTypeAttributes.Add(New Tuple(Of RtTransferObject, AuTransferObject, RndvRtRtAu)(aRtTransferObject, lAuTransferObject, lRtRtAu))
                lAssociatedRndvAu.Add(lRndvAu)
            Next
        End Sub

        ''' <summary>
        ''' Creates one IpTransferObject for each distinct Ip under InfoProfileComparer. Attribute
        ''' tuples are gathered only for the first RndvRtIp link that reaches a given Ip, using that
        ''' link's IP_VERSION. Later links to the same Ip are still written by
        ''' TransferRtIpAssociation, which selects links by IP alone.
        ''' </summary>
        Private Sub GetAssociatedInfoProfiles()
            Dim lAssociatedRndvIp As New List(Of RndvIp)
            For Each lRtIpAssociation As RndvRtIp In ObjectFromSourceDB.RndvRtIp
                Dim lIp As RndvIp = SyncCommon.GetInfoProfileByAssocIdAndVersion(SourceUnitOfWork, lRtIpAssociation.IP, lRtIpAssociation.IP_VERSION)
                ' Enumerable.Contains with a comparer scans the list in sequence, and a new
                ' InfoProfileComparer is created on each pass.
                If Not lAssociatedRndvIp.Contains(lIp, New InfoProfileComparer) Then
                    Dim lIpTransferObject = New IpTransferObject(lIp, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                    AssociatedInfoProfiles.Add(lIpTransferObject)
                    GetAssociatedInfoProfileAttributes(lRtIpAssociation, lIpTransferObject)
                    lAssociatedRndvIp.Add(lIp)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Same dedupe pattern for St rows under SampleTypeComparer. Attribute tuples come from the
        ''' first RndvRtSt link that reaches each St.
        ''' </summary>
        Private Sub GetAssociatedSampleTypes()
            Dim lAssociatedRndvSt As New List(Of RndvSt)
            For Each lRtStAssociation As RndvRtSt In ObjectFromSourceDB.RndvRtSt
                Dim lSt As RndvSt = SyncCommon.GetSampleTypeByAssocIdAndVersion(SourceUnitOfWork, lRtStAssociation.ST, lRtStAssociation.ST_VERSION)
                If Not lAssociatedRndvSt.Contains(lSt, New SampleTypeComparer) Then
                    Dim lStTransferObject = New StTransferObject(lSt, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                    AssociatedSampleTypes.Add(lStTransferObject)
                    GetAssociatedSampleTypeAttributes(lRtStAssociation, lStTransferObject)
                    lAssociatedRndvSt.Add(lSt)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Child links are read from the source RequestTypeRequests repository, filtered by this
        ''' row's RT and VERSION. Each distinct child under RequestTypeComparer becomes a new
        ''' RtTransferObject built with the entity constructor.
        ''' </summary>
        Private Sub GetAssociatedRequestTypes()
            Dim lAssociatedRndvRt As New List(Of RndvRt)
            ' This filter uses And, so both comparisons are evaluated for every row.
            Dim lAssignments = SourceUnitOfWork.RequestTypeRequests.Read.Where(Function(x) x.RT = ObjectFromSourceDB.RT And x.VERSION = ObjectFromSourceDB.VERSION)
            If lAssignments IsNot Nothing AndAlso lAssignments.Any Then
                For Each lRTRTAssociation As RndvRtRt In lAssignments
                    Dim lRT As RndvRt = SyncCommon.GetRequestTypeByAssocIdAndVersion(SourceUnitOfWork, lRTRTAssociation.RT_CHILD, lRTRTAssociation.RT_CHILD_VERSION)
                    If Not lAssociatedRndvRt.Contains(lRT, New RequestTypeComparer) Then
                        Dim lRTTransferObject = New RtTransferObject(lRT, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                        AssociatedRequestTypes.Add(lRTTransferObject)
                        GetAssociatedRequestTypeAttributes(lRTRTAssociation, lRTTransferObject)
                        lAssociatedRndvRt.Add(lRT)
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Recreates in the target each source RndvRtAu link of this row whose AU equals the
        ''' dependant's source AU. AU_VERSION is not part of the filter. AUSEQ and VALUE are copied,
        ''' the RT and AU keys are taken from the target rows, and language entities are copied from
        ''' each source link to its new link.
        ''' </summary>
        Private Sub TransferRtAuAssociation(ByVal aAssociatedAuTransferObject As AuTransferObject)
            Dim lAssociations As List(Of RndvRtAu) = ObjectFromSourceDB.RndvRtAu.Where(Function(x) x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU AndAlso x.RT = ObjectFromSourceDB.RT AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList
            If lAssociations IsNot Nothing AndAlso lAssociations.Count > 0 Then
                For Each lRtAuAssociation As RndvRtAu In lAssociations
                    ' A -1 AU_VERSION is kept as -1; any other value becomes the target Au row's
                    ' VERSION. For example, a source link with AU_VERSION 3 and a target Au at
                    ' VERSION 5 gives 5. IIf evaluates both branches, so NewTargetObjectToTransfer
                    ' must be set even for -1 links.
                    Dim lNewTargetAuVersion As Decimal = Convert.ToDecimal(IIf(lRtAuAssociation.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                    Dim lNewTargetRtAu As New RndvRtAu With {
                        .RT = NewTargetObjectToTransfer.RT,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                        .AU_VERSION = lNewTargetAuVersion,
                        .AUSEQ = lRtAuAssociation.AUSEQ,
                        .VALUE = lRtAuAssociation.VALUE
                    }
                    TargetUnitOfWork.RequestTypeAttributes.Create(lNewTargetRtAu)
                    TransferLanguageEntities(lRtAuAssociation, lNewTargetRtAu)
                Next
            End If
        End Sub
        Private Sub TransferRtLoAssociation(ByVal aAssociatedLoTransferObject As LoTransferObject)
            ' Only links that carry a concrete LO are selected here. The target link takes LO_TYPE
            ' and LO from the target location row and keeps the source SEQUENCE.
            Dim lAssociations As List(Of RndvRtLo) = ObjectFromSourceDB.RndvRtLo.Where(Function(x) x.LO.HasValue AndAlso x.LO.Value = aAssociatedLoTransferObject.ObjectFromSourceDB.LO AndAlso x.RT = ObjectFromSourceDB.RT AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList
            If lAssociations IsNot Nothing AndAlso lAssociations.Count > 0 Then
                For Each lRtLoAssociation As RndvRtLo In lAssociations
                    Dim lNewTargetRTLo = New RndvRtLo With {
                        .RT = NewTargetObjectToTransfer.RT,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .LO_TYPE = aAssociatedLoTransferObject.NewTargetObjectToTransfer.LO_TYPE,
                        .SEQUENCE = lRtLoAssociation.SEQUENCE,
                        .LO = aAssociatedLoTransferObject.NewTargetObjectToTransfer.LO
                    }
                    TargetUnitOfWork.RequestTypeLocations.Create(lNewTargetRTLo)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Selects links with no LO whose LO_TYPE equals the dependant's source LO_TYPE. The new
        ''' link sets only RT, VERSION, LO_TYPE and SEQUENCE, leaving LO unset.
        ''' </summary>
        Private Sub TransferRtLoTypeAssociation(ByVal aAssociatedloTypeTransferObject As LoTypeTransferObject)
            Dim lAssociations As List(Of RndvRtLo) = ObjectFromSourceDB.RndvRtLo.Where(Function(x) Not x.LO.HasValue AndAlso x.LO_TYPE = aAssociatedloTypeTransferObject.ObjectFromSourceDB.LO_TYPE AndAlso x.RT = ObjectFromSourceDB.RT AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList
            If lAssociations IsNot Nothing AndAlso lAssociations.Count > 0 Then
                For Each lRtLoAssociation As RndvRtLo In lAssociations
                    Dim lNewTargetRTLo = New RndvRtLo With {
                        .RT = NewTargetObjectToTransfer.RT,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .LO_TYPE = aAssociatedloTypeTransferObject.NewTargetObjectToTransfer.LO_TYPE,
                        .SEQUENCE = lRtLoAssociation.SEQUENCE
                    }
                    TargetUnitOfWork.RequestTypeLocations.Create(lNewTargetRTLo)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Recreates every source RndvRtIp link of this row whose IP equals the dependant's source
        ''' IP. The other columns are copied, the keys are remapped to target values, and
        ''' LAST_SCHED, LAST_CNT and LAST_VAL are recomputed before the row is created.
        ''' </summary>
        Private Sub TransferRtIpAssociation(aAssociatedIpTranferObject As IpTransferObject)
            Dim lAssociations As List(Of RndvRtIp) = ObjectFromSourceDB.RndvRtIp.Where(Function(x) x.IP = aAssociatedIpTranferObject.ObjectFromSourceDB.IP AndAlso x.RT = ObjectFromSourceDB.RT AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList
            If lAssociations IsNot Nothing AndAlso lAssociations.Count > 0 Then
                For Each lRtIpAssociation As RndvRtIp In lAssociations
                    ' Same -1 rule as AU_VERSION. IP_VERSION.Value throws if the link's IP_VERSION
                    ' is Nothing, and IIf evaluates the target VERSION in every case.
                    Dim lNewTargetIpVersion As Decimal = Convert.ToDecimal(IIf(lRtIpAssociation.IP_VERSION.Value = -1, -1, aAssociatedIpTranferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                    Dim lNewTargetRtIp As RndvRtIp = GetShallowCopyRndvRtIp(lRtIpAssociation)
                    lNewTargetRtIp.RT = NewTargetObjectToTransfer.RT
                    lNewTargetRtIp.VERSION = NewTargetObjectToTransfer.VERSION
                    lNewTargetRtIp.IP = aAssociatedIpTranferObject.NewTargetObjectToTransfer.IP
                    lNewTargetRtIp.IP_VERSION = lNewTargetIpVersion
                    ' The dependant's ObjectFromTargetDB is the Ip as it already exists in the
                    ' target, and it is used to find the existing link whose counters may be kept.
                    SetRtIpAssignmentFrequencyProperties(lNewTargetRtIp, aAssociatedIpTranferObject.ObjectFromTargetDB)
                    TargetUnitOfWork.RequestTypeInfoProfiles.Create(lNewTargetRtIp)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Clears LAST_SCHED and LAST_VAL and sets LAST_CNT to 0. The three values are copied back
        ''' from ObjectFromTargetDB only when a target row exists and FREQ_TP, FREQ_UNIT,
        ''' INVERT_FREQ and FREQ_VAL all match. For example, if FREQ_VAL changes from 7 to 14,
        ''' LAST_CNT restarts at 0; if all four match, the target's count survives the transfer.
        ''' </summary>
        Private Sub SetRtAssignmentFrequencyProperties(ByVal aTargetEntity As RndvRt)
            'derived values for frequencies
            aTargetEntity.LAST_SCHED = Nothing
            aTargetEntity.LAST_CNT = 0
            aTargetEntity.LAST_VAL = Nothing

            If Not (ObjectFromTargetDB Is Nothing) AndAlso
       aTargetEntity.FREQ_TP = ObjectFromTargetDB.FREQ_TP AndAlso
       aTargetEntity.FREQ_UNIT = ObjectFromTargetDB.FREQ_UNIT AndAlso
       aTargetEntity.INVERT_FREQ = ObjectFromTargetDB.INVERT_FREQ AndAlso
       aTargetEntity.FREQ_VAL = ObjectFromTargetDB.FREQ_VAL Then
                aTargetEntity.LAST_SCHED = ObjectFromTargetDB.LAST_SCHED
                aTargetEntity.LAST_CNT = ObjectFromTargetDB.LAST_CNT
                aTargetEntity.LAST_VAL = ObjectFromTargetDB.LAST_VAL
            End If

        End Sub

        ''' <summary>
        ''' Link-level version of the counter rule. Counters are kept only when both the target
        ''' RndvRt and the target Ip exist and the existing target link has the same four frequency
        ''' settings.
        ''' </summary>
        Private Sub SetRtIpAssignmentFrequencyProperties(ByRef aNewTargetRtIp As RndvRtIp, aIpObjectFromTargetDB As RndvIp)

            'derived values for frequencies
            aNewTargetRtIp.LAST_SCHED = Nothing
            aNewTargetRtIp.LAST_CNT = 0
            aNewTargetRtIp.LAST_VAL = Nothing

            If Not (ObjectFromTargetDB Is Nothing) AndAlso
           Not (aIpObjectFromTargetDB Is Nothing) Then

                ' SEQ is copied into a local before the query, and the query compares against that
                ' local.
                Dim lSeq As Decimal = aNewTargetRtIp.SEQ
                ' Looks for an existing target link on the target row with the same IP and SEQ
                ' whose IP_VERSION is either the target Ip's VERSION or -1. It uses the target
                ' row's RndvRtIp collection. IP_VERSION.Value throws for a row where it is
                ' Nothing.
                Dim lTargetRtIps = From x In ObjectFromTargetDB.RndvRtIp
                                   Where x.RT = ObjectFromTargetDB.RT AndAlso
                                         x.VERSION = ObjectFromTargetDB.VERSION AndAlso
                                         x.IP = aIpObjectFromTargetDB.IP AndAlso
                                         (x.IP_VERSION.Value = aIpObjectFromTargetDB.VERSION OrElse x.IP_VERSION.Value = -1) AndAlso
                                         x.SEQ = lSeq
                ' Count enumerates the query, and First enumerates it again. When several links
                ' match, only the first one is compared.
                If lTargetRtIps IsNot Nothing AndAlso lTargetRtIps.Count > 0 Then
                    Dim lTargetRtIp As RndvRtIp = lTargetRtIps.First
                    If aNewTargetRtIp.FREQ_TP = lTargetRtIp.FREQ_TP AndAlso
                       aNewTargetRtIp.FREQ_UNIT = lTargetRtIp.FREQ_UNIT AndAlso
                       aNewTargetRtIp.INVERT_FREQ = lTargetRtIp.INVERT_FREQ AndAlso
                       aNewTargetRtIp.FREQ_VAL = lTargetRtIp.FREQ_VAL Then
                        aNewTargetRtIp.LAST_SCHED = lTargetRtIp.LAST_SCHED
                        aNewTargetRtIp.LAST_CNT = lTargetRtIp.LAST_CNT
                        aNewTargetRtIp.LAST_VAL = lTargetRtIp.LAST_VAL
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Recreates every source RndvRtSt link of this row whose ST equals the dependant's source
        ''' ST. It uses the same steps as TransferRtIpAssociation: shallow copy, remap keys, keep -1
        ''' versions, recompute counters, then create.
        ''' </summary>
        Private Sub TransferRtStAssociation(ByVal aAssociatedStTranferObject As StTransferObject)
            Dim lAssociations As List(Of RndvRtSt) = ObjectFromSourceDB.RndvRtSt.Where(Function(x) x.ST = aAssociatedStTranferObject.ObjectFromSourceDB.ST AndAlso x.RT = ObjectFromSourceDB.RT AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList
            If lAssociations IsNot Nothing AndAlso lAssociations.Count > 0 Then
                For Each lRtStAssociation As RndvRtSt In lAssociations
                    ' A -1 ST_VERSION is kept; any other value becomes the target St row's
                    ' VERSION. ST_VERSION.Value throws if it is Nothing.
                    Dim lNewTargetStVersion As Decimal = Convert.ToDecimal(IIf(lRtStAssociation.ST_VERSION.Value = -1, -1, aAssociatedStTranferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                    Dim lNewTargetRtSt As RndvRtSt = GetShallowCopyRndvRtSt(lRtStAssociation)
                    lNewTargetRtSt.RT = NewTargetObjectToTransfer.RT
                    lNewTargetRtSt.VERSION = NewTargetObjectToTransfer.VERSION
                    lNewTargetRtSt.ST = aAssociatedStTranferObject.NewTargetObjectToTransfer.ST
                    lNewTargetRtSt.ST_VERSION = lNewTargetStVersion
                    SetRtStAssignmentFrequencyProperties(lNewTargetRtSt, aAssociatedStTranferObject.ObjectFromTargetDB)
                    TargetUnitOfWork.RequestTypeSampleTypes.Create(lNewTargetRtSt)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Same counter rule as the Ip link version, matched on ST, SEQ and an ST_VERSION equal to
        ''' the target St's VERSION or -1 within the target row's RndvRtSt collection.
        ''' </summary>
        Private Sub SetRtStAssignmentFrequencyProperties(ByRef aNewTargetRtSt As RndvRtSt, aStObjectFromTargetDB As RndvSt)

            'derived values for frequencies
            aNewTargetRtSt.LAST_SCHED = Nothing
            aNewTargetRtSt.LAST_CNT = 0
            aNewTargetRtSt.LAST_VAL = Nothing

            If Not (ObjectFromTargetDB Is Nothing) AndAlso
           Not (aStObjectFromTargetDB Is Nothing) Then

                Dim lSeq As Decimal = aNewTargetRtSt.SEQ
                Dim lTargetRtSts = From x In ObjectFromTargetDB.RndvRtSt
                                   Where x.RT = ObjectFromTargetDB.RT AndAlso
                                         x.VERSION = ObjectFromTargetDB.VERSION AndAlso
                                         x.ST = aStObjectFromTargetDB.ST AndAlso
                                         (x.ST_VERSION.Value = aStObjectFromTargetDB.VERSION OrElse x.ST_VERSION.Value = -1) AndAlso
                                         x.SEQ = lSeq
                If lTargetRtSts IsNot Nothing AndAlso lTargetRtSts.Count > 0 Then
                    Dim lTargetRtSt As RndvRtSt = lTargetRtSts.First
                    If aNewTargetRtSt.FREQ_TP = lTargetRtSt.FREQ_TP AndAlso
                       aNewTargetRtSt.FREQ_UNIT = lTargetRtSt.FREQ_UNIT AndAlso
                       aNewTargetRtSt.INVERT_FREQ = lTargetRtSt.INVERT_FREQ AndAlso
                       aNewTargetRtSt.FREQ_VAL = lTargetRtSt.FREQ_VAL Then
                        aNewTargetRtSt.LAST_SCHED = lTargetRtSt.LAST_SCHED
                        aNewTargetRtSt.LAST_CNT = lTargetRtSt.LAST_CNT
                        aNewTargetRtSt.LAST_VAL = lTargetRtSt.LAST_VAL
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads the source child links from the RequestTypeRequests repository, not from a
        ''' navigation collection. It selects rows whose RT_CHILD equals the child's source RT for
        ''' this RT and VERSION. RT_CHILD_VERSION is not part of the filter.
        ''' </summary>
        Private Sub TransferRtRtAssociation(ByVal aAssociatedRtTranferObject As RtTransferObject)
            Dim lAssociations As List(Of RndvRtRt) = SourceUnitOfWork.RequestTypeRequests.Read.Where(Function(x) x.RT_CHILD = aAssociatedRtTranferObject.ObjectFromSourceDB.RT AndAlso x.RT = ObjectFromSourceDB.RT AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList
            If lAssociations IsNot Nothing AndAlso lAssociations.Count > 0 Then
                For Each lRtRtAssociation As RndvRtRt In lAssociations
                    ' A -1 RT_CHILD_VERSION is kept; any other value becomes the target child's
                    ' VERSION. For example, a source link at RT_CHILD_VERSION 2 with the child
                    ' landing at VERSION 4 gives 4.
                    Dim lNewTargetChildVersion As Decimal = Convert.ToDecimal(IIf(lRtRtAssociation.RT_CHILD_VERSION.Value = -1, -1, aAssociatedRtTranferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                    Dim lNewTargetRtRt As RndvRtRt = GetShallowCopyRndvRtRt(lRtRtAssociation)
                    lNewTargetRtRt.RT = NewTargetObjectToTransfer.RT
                    lNewTargetRtRt.VERSION = NewTargetObjectToTransfer.VERSION
                    lNewTargetRtRt.RT_CHILD = aAssociatedRtTranferObject.NewTargetObjectToTransfer.RT
                    lNewTargetRtRt.RT_CHILD_VERSION = lNewTargetChildVersion
                    ' The child's ObjectFromTargetDB is the child as it exists in the target, and
                    ' it is used to find the existing target link whose counters may be kept.
                    SetRtRtAssignmentFrequencyProperties(lNewTargetRtRt, aAssociatedRtTranferObject.ObjectFromTargetDB)
                    TargetUnitOfWork.RequestTypeRequests.Create(lNewTargetRtRt)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Same counter rule for child links. Unlike the Ip and St versions, it queries the target
        ''' RequestTypeRequests repository instead of a navigation collection on ObjectFromTargetDB.
        ''' </summary>
        Private Sub SetRtRtAssignmentFrequencyProperties(ByRef aNewTargetRtRt As RndvRtRt, aRtObjectFromTargetDB As RndvRt)

            'derived values for frequencies
            aNewTargetRtRt.LAST_SCHED = Nothing
            aNewTargetRtRt.LAST_CNT = 0
            aNewTargetRtRt.LAST_VAL = Nothing

            If Not (ObjectFromTargetDB Is Nothing) AndAlso
           Not (aRtObjectFromTargetDB Is Nothing) Then

                Dim lSeq As Decimal = aNewTargetRtRt.SEQ
                ' Matches on the target parent's RT and VERSION, the target child's RT, SEQ, and
                ' an RT_CHILD_VERSION equal to the child's target VERSION or -1.
                Dim lTargetRtRts = From x In TargetUnitOfWork.RequestTypeRequests.Read
                                   Where x.RT = ObjectFromTargetDB.RT AndAlso
                                         x.VERSION = ObjectFromTargetDB.VERSION AndAlso
                                         x.RT_CHILD = aRtObjectFromTargetDB.RT AndAlso
                                         (x.RT_CHILD_VERSION.Value = aRtObjectFromTargetDB.VERSION OrElse x.RT_CHILD_VERSION.Value = -1) AndAlso
                                         x.SEQ = lSeq
                If lTargetRtRts IsNot Nothing AndAlso lTargetRtRts.Count > 0 Then
                    Dim lTargetRtRt As RndvRtRt = lTargetRtRts.First
                    If aNewTargetRtRt.FREQ_TP = lTargetRtRt.FREQ_TP AndAlso
                       aNewTargetRtRt.FREQ_UNIT = lTargetRtRt.FREQ_UNIT AndAlso
                       aNewTargetRtRt.INVERT_FREQ = lTargetRtRt.INVERT_FREQ AndAlso
                       aNewTargetRtRt.FREQ_VAL = lTargetRtRt.FREQ_VAL Then
                        aNewTargetRtRt.LAST_SCHED = lTargetRtRt.LAST_SCHED
                        aNewTargetRtRt.LAST_CNT = lTargetRtRt.LAST_CNT
                        aNewTargetRtRt.LAST_VAL = lTargetRtRt.LAST_VAL
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns False, meaning skip, only when the source row exists, its context resolves in
        ''' the target and a target row with the same VERSION already exists. In every other case it
        ''' returns True. The context check runs before the version comparison, so an unmappable
        ''' context throws even when the versions are equal. When the source row is Nothing, True is
        ''' returned without any context check.
        ''' </summary>
        Public Overrides Function CheckIfMustBeTransfered() As Boolean
            If Not (ObjectFromSourceDB Is Nothing) AndAlso
               ContextExistsInTargetDb() AndAlso
                       Not (ObjectFromTargetDB Is Nothing) AndAlso
                       ObjectFromTargetDB.VERSION = ObjectFromSourceDB.VERSION Then
                ' On skip, the existing target row becomes NewTargetObjectToTransfer. A parent's
                ' association code reads that value to key its link rows, so it must be set on
                ' this path as well.
                Me.NewTargetObjectToTransfer = ObjectFromTargetDB
                Common.Logger.Instance.Info(String.Format("Skipped synchronization of {0}. No changes were detected.", SourceSyncObjectDTO.GetIdentityInformation))
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Maps the source CONTEXT id to a target id by matching DESCRIPTION, and stores the result
        ''' in TargetPpContextId. For example, source CONTEXT 4 with a given description, matched by
        ''' a target context 9 with the same description, gives TargetPpContextId 9. A CONTEXT that
        ''' is Nothing or not above 0 skips the mapping. The method returns True or throws; it never
        ''' returns False.
        ''' </summary>
        Private Function ContextExistsInTargetDb() As Boolean
            If ObjectFromSourceDB.CONTEXT IsNot Nothing AndAlso ObjectFromSourceDB.CONTEXT > 0 Then
                Dim lSourceContextList = SourceUnitOfWork.Context.Read.Where(Function(x) x.CONTEXT = ObjectFromSourceDB.CONTEXT.Value)
                If lSourceContextList IsNot Nothing AndAlso lSourceContextList.Count > 0 Then
                    Dim lSourceContextDescription = lSourceContextList.First.DESCRIPTION
                    ' Matching is by exact description. When several target contexts match, the
                    ' first one supplies the id.
                    Dim lTargetContextList = TargetUnitOfWork.Context.Read.Where(Function(x) x.DESCRIPTION.Equals(lSourceContextDescription))
                    If lTargetContextList Is Nothing OrElse lTargetContextList.Count = 0 Then
                        Common.Logger.Instance.ErrorFormat(
                            "Context with description ""{0}"" of {1} was not found in target database.", lSourceContextList.First.DESCRIPTION, SourceSyncObjectDTO.GetIdentityInformation)
                        Throw New SynchronizationException(
                            "Context with description ""{0}"" of {1} was not found in target database.", lSourceContextList.First.DESCRIPTION, SourceSyncObjectDTO.GetIdentityInformation)
                    End If

                    'set context to target object
                    TargetPpContextId = lTargetContextList.First.CONTEXT
                Else
                    ' The source row refers to a CONTEXT id that has no row in the source Context
                    ' repository, so the transfer cannot proceed.
                    Common.Logger.Instance.ErrorFormat(
                        "Context with id ""{0}"" of {1} was not found in source database.", ObjectFromSourceDB.CONTEXT, SourceSyncObjectDTO.GetIdentityInformation)
                    Throw New SynchronizationException(
                        "Context with id ""{0}"" of {1} was not found in source database.", ObjectFromSourceDB.CONTEXT.ToString, SourceSyncObjectDTO.GetIdentityInformation)
                End If
            End If
            Return True
        End Function


        ''' <summary>
        ''' Builds one RndvRtIpAu row from a tuple. Item1 supplies the target IP and VERSION, Item2
        ''' supplies the target AU and VERSION, and Item3 supplies SEQ, AUSEQ, VALUE and the -1
        ''' markers. Language entities are then copied from the source link to the new one.
        ''' </summary>
        Private Sub TransferRtIpAuAssociations(aTuple As Tuple(Of IpTransferObject, AuTransferObject, RndvRtIpAu))
            Dim lAttachedIpAuAssociation = New RndvRtIpAu With {
                .RT = NewTargetObjectToTransfer.RT,
                .VERSION = NewTargetObjectToTransfer.VERSION,
                .IP = aTuple.Item1.NewTargetObjectToTransfer.IP,
                .IP_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.IP_VERSION = -1, -1, aTuple.Item1.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture),
                .SEQ = aTuple.Item3.SEQ,
                .AU = aTuple.Item2.NewTargetObjectToTransfer.AU,
                .AU_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.AU_VERSION = -1, -1, aTuple.Item2.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture),
                .AUSEQ = aTuple.Item3.AUSEQ,
                .VALUE = aTuple.Item3.VALUE
            }
            ' The row is created before TransferLanguageEntities runs, and that call receives the
            ' new row as its target.
            TargetUnitOfWork.RequestTypeInfoProfileAttributes.Create(lAttachedIpAuAssociation)
            TransferLanguageEntities(aTuple.Item3, lAttachedIpAuAssociation)
        End Sub
        ''' <summary>
        ''' Same construction for RndvRtStAu rows. It uses the If operator, which evaluates only the
        ''' chosen branch, unlike IIf in the Ip and child Rt versions.
        ''' </summary>
        Private Sub TransferRtStAuAssociations(aTuple As Tuple(Of StTransferObject, AuTransferObject, RndvRtStAu))
            Dim lAttachedStAuAssociation = New RndvRtStAu With {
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
            TargetUnitOfWork.RequestTypeSampleTypeAttributes.Create(lAttachedStAuAssociation)
            TransferLanguageEntities(aTuple.Item3, lAttachedStAuAssociation)
        End Sub
        ''' <summary>
        ''' Same construction for RndvRtRtAu rows. RT_CHILD comes from the child's target row, and
        ''' -1 versions are kept.
        ''' </summary>
        Private Sub TransferRtRtAuAssociations(aTuple As Tuple(Of RtTransferObject, AuTransferObject, RndvRtRtAu))
            Dim lAttachedRtRtAuAssociation = New RndvRtRtAu With {
                .RT = NewTargetObjectToTransfer.RT,
                .VERSION = NewTargetObjectToTransfer.VERSION,
                .RT_CHILD = aTuple.Item1.NewTargetObjectToTransfer.RT,
                .RT_CHILD_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.RT_CHILD_VERSION = -1, -1, aTuple.Item1.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture),
                .SEQ = aTuple.Item3.SEQ,
                .AU = aTuple.Item2.NewTargetObjectToTransfer.AU,
                .AU_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.AU_VERSION = -1, -1, aTuple.Item2.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture),
                .AUSEQ = aTuple.Item3.AUSEQ,
                .VALUE = aTuple.Item3.VALUE
            }
            TargetUnitOfWork.RequestTypeRequestAttributes.Create(lAttachedRtRtAuAssociation)
            TransferLanguageEntities(aTuple.Item3, lAttachedRtRtAuAssociation)
        End Sub


        ''' <summary>
        ''' Gets shallow copy from all properties excetp ip reference properties
        ''' </summary>
        Private Function GetShallowCopyRndvRtIp(aRndvRtIp As RndvRtIp) As RndvRtIp
            ' RT, VERSION, IP and IP_VERSION are copied as well, but TransferRtIpAssociation
            ' overwrites them with target keys. The copied LAST_* counters are reset by
            ' SetRtIpAssignmentFrequencyProperties.
            Return New RndvRtIp With {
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
        ''' Gets shallow copy from all properties excetp st reference properties
        ''' </summary>
        Private Function GetShallowCopyRndvRtSt(aRndvRtSt As RndvRtSt) As RndvRtSt
            ' As with the Ip copy, the key columns and LAST_* counters copied here are overwritten
            ' by TransferRtStAssociation and SetRtStAssignmentFrequencyProperties.
            Return New RndvRtSt With {.RT = aRndvRtSt.RT,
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
        ''' Gets shallow copy from all properties excetp rt reference properties
        ''' </summary>
        Private Function GetShallowCopyRndvRtRt(aRndvRtRt As RndvRtRt) As RndvRtRt
            ' The key columns and counters copied here are overwritten by TransferRtRtAssociation
            ' and SetRtRtAssignmentFrequencyProperties. RQ_UC and NR_PLANNED_RQ pass through
            ' unchanged.
            Return New RndvRtRt With {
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

        ''' <summary>
        ''' This method works with valid values from codeliists table.
        ''' </summary>
        Private Sub TransferRtCl()
            ' When the source holds no class row for this RT_CL, nothing is created or updated.
            ' Otherwise the target row with the same RT_CL code decides between create and update.
            Dim lRtClFromSource As RndvRtCl = SourceUnitOfWork.RequestTypeClass.Read.FirstOrDefault(Function(x) x.RT_CL = ObjectFromSourceDB.RT_CL)
            If lRtClFromSource IsNot Nothing Then
                Dim lExistingRequestTypeClass = TargetUnitOfWork.RequestTypeClass.Read.FirstOrDefault(Function(x) x.RT_CL = lRtClFromSource.RT_CL)
                If lExistingRequestTypeClass Is Nothing Then
                    CreateNewRtClInTargetDB(lRtClFromSource)
                Else
                    UpdateRtClInTargetDB(lRtClFromSource, lExistingRequestTypeClass)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Creates the class row marked TRANSFERRED True and copies its language entities. It then
        ''' creates an RndvLcType with a fresh target sequence id and LCTYPE_VALUE equal to the
        ''' RT_CL code. Only this create path adds the life cycle type row; the update path does
        ''' not.
        ''' </summary>
        Private Sub CreateNewRtClInTargetDB(lRtClFromSource As RndvRtCl)
            Dim lNewRtClForTarget As New RndvRtCl With {
                .RT_CL = lRtClFromSource.RT_CL,
                .DESCRIPTION = lRtClFromSource.DESCRIPTION,
                .LAST_MODIFIED = lRtClFromSource.LAST_MODIFIED,
                .TRANSFERRED = NullableBool.True
            }
            TargetUnitOfWork.RequestTypeClass.Create(lNewRtClForTarget)
            'language entities
            TransferLanguageEntities(lRtClFromSource, lNewRtClForTarget)
            'transfer the LCType on target
            Dim TL As RndvLcType = New RndvLcType With {
                .LCTYPE = TargetUnitOfWork.GetSequence(Of RndvLcType),
                .LCTYPE_VALUE = lRtClFromSource.RT_CL,
                .TRANSFERRED = NullableBool.True
                }
            TargetUnitOfWork.LifeCycleTypeRepository.Create(TL)
        End Sub

        ''' <summary>
        ''' Changes the target only when both LAST_MODIFIED values are present. If either is
        ''' Nothing, the method returns without a check or an error. A transferred target is
        ''' overwritten whenever the timestamps differ in either direction: a source at 10:00
        ''' against a target at 12:00 compares to -1 and still overwrites.
        ''' </summary>
        Private Sub UpdateRtClInTargetDB(aRtClFromSource As RndvRtCl, aRtClFromTarget As RndvRtCl)
            If aRtClFromSource.LAST_MODIFIED IsNot Nothing Then
                If aRtClFromTarget.LAST_MODIFIED IsNot Nothing Then
                    Dim lComparisonResult = DateTimeOffset.Compare(aRtClFromSource.LAST_MODIFIED.Value, aRtClFromTarget.LAST_MODIFIED.Value)
                    ' A target class row that was not itself created by a transfer is protected:
                    ' the transfer throws instead of editing it. This check is reached only when
                    ' both timestamps are present.
                    If aRtClFromTarget.TRANSFERRED = NullableBool.True Then
                        If lComparisonResult <> 0 Then
                            aRtClFromTarget.DESCRIPTION = aRtClFromSource.DESCRIPTION
                            aRtClFromTarget.LAST_MODIFIED = aRtClFromSource.LAST_MODIFIED
                            aRtClFromTarget.TRANSFERRED = NullableBool.True
                            Me.TargetUnitOfWork.RequestTypeClass.Update(aRtClFromTarget)
                            'language entities
                            UpdateLanguageEntities(aRtClFromSource, aRtClFromTarget)
                        End If
                    Else
                        ' This DTO exists only to format the identity text for the log entry and
                        ' the exception.
                        Dim lRtClDto As New BusinessLayer.Interfaces.Model.SyncObjectDTO With {.ShortDescription = aRtClFromTarget.RT_CL, .Type = ObjectType.RequestTypeClass}
                        Common.Logger.Instance.ErrorFormat("{0} is not transferable because target object is not a transferred object.", lRtClDto.GetIdentityInformation)
                        Throw New SynchronizationException("{0} is not transferable because target object is not a transferred object.", lRtClDto.GetIdentityInformation)
                    End If
                End If
            End If
        End Sub

    End Class
End Namespace
