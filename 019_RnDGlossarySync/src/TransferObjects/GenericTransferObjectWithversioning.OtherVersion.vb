' Transfers a versioned, life-cycle-bearing configuration entity from a source unit of work into a
' target one, and serves as the base for concrete transfer objects. CheckTransferability rejects
' the transfer unless the source object exists and is active, its life-cycle, status,
' self-targeting transition and operational life-cycle exist in the target, and any existing
' target copy is a transferred object whose version is not higher. Transfer builds a shallow copy,
' remaps life-cycle and status ids to target ids and sets entity-specific properties from either a
' new sequence or the existing target object. It then saves the copy, copies language entities,
' writes a history row and inserts a Transferred event. CheckIfMustBeTransfered skips objects
' whose target version equals the source version, and DeactivateOldObjectInTargetDatabase
' deactivates an active target copy. Each Transfer call replaces the two lookup caches used by the
' private existence helpers.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Services
Imports RnD.Common.Interfaces
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.Repo.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Utilities
Imports RnD.Model.EF

Namespace TransferObjects
    ''' <summary>
    ''' Represents the generic transfer object family that are interacting with an objects from the database.
    ''' All transfer objects should be descendant of this class. The class implements most of the necessary checks before,
    ''' and actions after transfer.
    ''' </summary>
    ''' <typeparam name="T">Primary entity that is being processed by the transfer object.</typeparam>
    ''' <typeparam name="THistory">Appropriate history entity.</typeparam>
    Public MustInherit Class GenericTransferObjectWithversioning(Of T As {Class, IEntityWithLifecycle, IConfigurationalEntityWithVersioning, 
                                                                          IDeactivatableEntity, IHasSequence, ITransferableEntity,
                                                                          IStatusChangingConfigurationEntity}, 
                                                                    THistory As {Class, IEntity, IStandardAuditEntity, New})
        Inherits GenericTransferObject(Of T)

        ''' <summary>
        ''' Remembers life-cycle existence results keyed by life-cycle and version. It is Nothing
        ''' until Transfer creates it, so LifeCycleExistsInTargetDatabase can only run after
        ''' Transfer has started, and results never carry over from one Transfer call to the next.
        ''' </summary>
        Private mLifeCycleCheckerInTargetDatabaseCache As List(Of LifeCycleCheckerCacheItem)
        ''' <summary>
        ''' Remembers self-targeting transition results keyed by life-cycle, version and status.
        ''' Like the life-cycle cache, Transfer recreates it, so it starts empty on every Transfer
        ''' call.
        ''' </summary>
        Private mSelfTargetingLifeCycleTransitionCheckerInTargetDatabaseCache As List(Of SelfTargetingLifeCycleTransitionCheckerCacheItem)

        ''' <summary>
        ''' Target database id of the context matched to the source object's context. Only
        ''' ContextExistsInTargetDb sets it, and only when the source object has a positive context;
        ''' otherwise it keeps its previous value, initially 0.
        ''' </summary>
        Protected Property TargetContextId As Decimal

        ''' <summary>
        ''' The base class receives every dependency except the status modifier. That one is kept
        ''' here because DeactivateOldObjectInTargetDatabase needs it.
        ''' </summary>
        Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO,
                       ByVal aSourceUoW As IUnitOfWork,
                       ByVal aTargetUoW As IUnitOfWork,
                       ByVal aSyncCommon As ISyncCommon,
                       ByVal aStatusModifierApi As IStatusModifierApi,
                       ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
            Me.StatusModifierApi = aStatusModifierApi
        End Sub

        ''' <summary>
        ''' Basic constructor for unit testing.
        ''' </summary>
        Public Sub New()
            ' Only the source DTO is set. The units of work, sync helpers and status modifier stay
            ' unset, so any path that touches them needs further setup.
            SourceSyncObjectDTO = New SyncObjectDTO()
        End Sub

        ''' <summary />
        Protected Overrides Sub AfterObjectIsCreated(ByVal aDestinationObject As T)
            ' The base work runs first, and language entities are copied afterwards. Both
            ' DirectCast calls throw InvalidCastException unless the source and target objects
            ' implement IHasLanguageEntity.
            MyBase.AfterObjectIsCreated(aDestinationObject)

            'Final Step...
            TransferLanguageEntities(DirectCast(ObjectFromSourceDB, IHasLanguageEntity), DirectCast(aDestinationObject, IHasLanguageEntity))

        End Sub

        ''' <summary>
        ''' Only delegates to the base implementation. Transfer below does not call it.
        ''' </summary>
        Protected Overrides Sub AfterObjectIsUpdated(ByVal aDestinationObject As T)
            MyBase.AfterObjectIsUpdated(aDestinationObject)

        End Sub

        ''' <summary>
        ''' Maps the source object's context to a target context by matching DESCRIPTION, and stores
        ''' the target id in TargetContextId. Every path that does not throw returns True, so
        ''' failure comes as a SynchronizationException and never as False. Objects without
        ''' IEntityWithContext, or with CONTEXT of zero or less, skip the mapping. Example: source
        ''' context 7 described "Lab A" resolves to the target context described "Lab A", say id 12,
        ''' so TargetContextId becomes 12.
        ''' </summary>
        Protected Function ContextExistsInTargetDb() As Boolean

            If (GetType(IEntityWithContext).IsAssignableFrom(ObjectFromSourceDB.GetType())) Then
                Dim lObjectFromSourceDB = DirectCast(ObjectFromSourceDB, IEntityWithContext)

                If lObjectFromSourceDB.CONTEXT > 0 Then
                    ' Looks up the source context by id; an empty result leads to the
                    ' source-database error below.
                    Dim lContext = SourceUnitOfWork.Context.Read().Where(Function(x) x.CONTEXT = lObjectFromSourceDB.CONTEXT)
                    If Not lContext Is Nothing AndAlso lContext.Count > 0 Then

                        Dim lDescription = lContext.First().DESCRIPTION

                        ' The target context is matched by description, not by id. When several
                        ' target contexts share the description, First() picks one of them.
                        Dim lTargetContext = TargetUnitOfWork.Context.Read().Where(Function(x) x.DESCRIPTION.Equals(lDescription))
                        If lTargetContext Is Nothing OrElse lTargetContext.Count() = 0 Then
                            Logger.Instance.ErrorFormat("Context with description ""{0}"" of {1} was not found in target database.",
                                                     lContext.First().DESCRIPTION,
                                                     SourceSyncObjectDTO.GetIdentityInformation())
                            Throw New SynchronizationException("Context with description ""{0}"" of {1} was not found in target database.", lContext.First().DESCRIPTION, SourceSyncObjectDTO.GetIdentityInformation)
                        Else
                            Me.TargetContextId = lTargetContext.First().CONTEXT
                        End If
                    Else
                        Logger.Instance.ErrorFormat("Context with id ""{0}"" of {1} was not found in source database.",
                                                     lObjectFromSourceDB.CONTEXT,
                                                     SourceSyncObjectDTO.GetIdentityInformation())
                        Throw New SynchronizationException("Context with id ""{0}"" of {1} was not found in source database.", lObjectFromSourceDB.CONTEXT.ToString(), SourceSyncObjectDTO.GetIdentityInformation())
                    End If
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Method that is processing source object by assigning appropriate properties.
        ''' After assigning properties it stored (created or updated) the prepared object in the target database.
        ''' </summary>
        Public Overrides Sub Transfer(ByVal aSyncExecutor As RndvUs, ByVal aSourceDBName As String, ByVal aTargetDBName As String)
            ' Both caches are replaced here, so cached answers are valid only within this one
            ' Transfer call.
            mLifeCycleCheckerInTargetDatabaseCache = New List(Of LifeCycleCheckerCacheItem)()
            mSelfTargetingLifeCycleTransitionCheckerInTargetDatabaseCache = New List(Of SelfTargetingLifeCycleTransitionCheckerCacheItem)()

            ' The copy starts with the source database's ids. The steps below rewrite life-cycle,
            ' status and operational life-cycle before anything is saved.
            NewTargetObjectToTransfer = GetSourceObjectShallowCopy()

            ' Remapping happens only when both LC and LC_VERSION have values. If the target
            ' life-cycle cannot be resolved, both fields become 0 instead of keeping the source
            ' ids.
            If NewTargetObjectToTransfer.LC.HasValue AndAlso
                NewTargetObjectToTransfer.LC_VERSION.HasValue Then
                Dim lLifeCycle = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, NewTargetObjectToTransfer.LC, NewTargetObjectToTransfer.LC_VERSION)

                NewTargetObjectToTransfer.LC = If(lLifeCycle Is Nothing, 0, lLifeCycle.LC)
                NewTargetObjectToTransfer.LC_VERSION = If(lLifeCycle Is Nothing, 0, lLifeCycle.VERSION)
            End If

            ' Remaps the status the same way, and an unresolved status becomes 0. A null SS stays
            ' null.
            If NewTargetObjectToTransfer.SS.HasValue Then
                Dim lStatus = SyncCommon.ResolveTargetStatus(SourceUnitOfWork, TargetUnitOfWork, NewTargetObjectToTransfer.SS)

                NewTargetObjectToTransfer.SS = If(lStatus Is Nothing, 0, lStatus.SS)
            End If

            ' Runs after life-cycle and status are remapped, on the same copy.
            ResolveOperationalLifecycle(NewTargetObjectToTransfer)

            ' A new target object takes a fresh sequence from the target unit of work. An existing
            ' one takes its properties from the target database object, or else from the local
            ' target object, so the saved row updates that entity.
            If ObjectFromTargetDB Is Nothing AndAlso (ObjectFromTargetLocal Is Nothing) Then
                Logger.Instance.Info(String.Format("{0} does not exist in the target database, it is going to be created.", SourceSyncObjectDTO.GetIdentityInformation()))
                SetSpecificEntityProperties(NewTargetObjectToTransfer, TargetUnitOfWork.GetSequence(Of T)())
            Else
                Logger.Instance.Info(String.Format("{0} exists in the target database, it is going to be updated.", SourceSyncObjectDTO.GetIdentityInformation()))
                SetSpecificEntityProperties(NewTargetObjectToTransfer, If(ObjectFromTargetDB, ObjectFromTargetLocal))
            End If

            ' This flag is what CheckTransferability later requires on an existing target copy
            ' before it allows a newer version over it.
            NewTargetObjectToTransfer.TRANSFERRED = NullableBool.Yes
            ' Create is used whether the object is new or existing. AfterObjectIsCreated, and
            ' therefore the language transfer, runs in both cases.
            TargetObjectRepository.Create(NewTargetObjectToTransfer)
            AfterObjectIsCreated(NewTargetObjectToTransfer)

            ' The audit row is written after the object is created, so
            ' SetSpecificHistoryEntityProperties sees the final target values.
            AddAuditTrail(NewTargetObjectToTransfer, aSyncExecutor, aSourceDBName, aTargetDBName)

            GetAccessRights(ObjectFromSourceDB)

            ' A Transferred event is always inserted; when EventDetails is Nothing, an empty
            ' detail array is passed.
            If EventDetails IsNot Nothing Then
                TargetUnitOfWork.InsertEvent(NewTargetObjectToTransfer, EventType.Transferred, EventDetails)
            Else
                TargetUnitOfWork.InsertEvent(NewTargetObjectToTransfer, EventType.Transferred, New CustomKeyValuePair(Of String, Object)() {})
            End If
        End Sub

        ''' <summary>
        ''' Returns False only when both objects exist and their versions are equal. Example: source
        ''' 3 and target 3 skip the transfer, while source 4 and target 3 go ahead. On a skip,
        ''' NewTargetObjectToTransfer falls back to the target object only if nothing was prepared
        ''' yet, so later steps still have an object to refer to.
        ''' </summary>
        Public Overridable Function CheckIfMustBeTransfered() As Boolean
            ' Added to skip the object if it already exists in the target DB
            ' It is important that it is not checked for the source DB because normally all of them are deactivated
            If ObjectFromSourceDB IsNot Nothing AndAlso ObjectFromTargetDB IsNot Nothing AndAlso ObjectFromTargetDB.VERSION = ObjectFromSourceDB.VERSION Then
                If NewTargetObjectToTransfer Is Nothing Then
                    NewTargetObjectToTransfer = ObjectFromTargetDB
                End If
                Logger.Instance.Info(String.Format("Skipped synchronization of {0}. No changes were detected.", SourceSyncObjectDTO.GetIdentityInformation()))
                Return False
            End If
            Return True
        End Function


        ''' <summary>
        ''' Method that checks if source object is transferable based on target objects state in the target database.
        ''' </summary>
        Public Overrides Sub CheckTransferability()
            ' This check comes first because every later check dereferences ObjectFromSourceDB.
            If ObjectFromSourceDB Is Nothing Then
                Logger.Instance.ErrorFormat("{0} not found.", SourceSyncObjectDTO.GetIdentityInformation())
                Throw New SynchronizationException("{0} not found.", SourceSyncObjectDTO.GetIdentityInformation())
            End If

            ' ACTIVE must be exactly Yes; any other value rejects the source object.
            If ObjectFromSourceDB.ACTIVE <> NullableBool.Yes Then
                Logger.Instance.ErrorFormat("{0} is not transferable because source object is not active.", SourceSyncObjectDTO.GetIdentityInformation())
                Throw New SynchronizationException("{0} is not transferable because source object is not active.", SourceSyncObjectDTO.GetIdentityInformation())
            End If

            ' The life-cycle name is looked up only to build the error text, and it comes from the
            ' source database.
            If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.LC, ObjectFromSourceDB.LC_VERSION) Then

                Dim lLifecycleName = GetLifeCycleName()

                Dim lErrorDescription As String = String.Format("{0} is not transferable: Required Life-cycle with short description = {1} and version = {2} " &
                                                                "does not exist on the target database.",
                                                                SourceSyncObjectDTO.GetIdentityInformation(),
                                                                lLifecycleName,
                                                                ObjectFromSourceDB.LC_VERSION)

                Logger.Instance.Error(lErrorDescription)
                Throw New SynchronizationException(lErrorDescription)
            End If

            ' The message says "id", but it shows the source status description returned by
            ' GetStatusName.
            If Not SyncCommon.StatusExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SS) Then

                Dim lStatusName = GetStatusName()

                Dim lErrorDescription As String = String.Format("{0} is not transferable: Required Status with id = {1} does not exist on the target database.",
                                                                SourceSyncObjectDTO.GetIdentityInformation(),
                                                                lStatusName)

                Logger.Instance.Error(lErrorDescription)
                Throw New SynchronizationException(lErrorDescription)
            End If

            ' Requires a transition from the object's status back to that same status within its
            ' life-cycle in the target. The message reuses placeholder {1} for both ends of that
            ' transition.
            If Not SyncCommon.DoesSelfTargetingTransitionExist(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.LC, ObjectFromSourceDB.LC_VERSION, ObjectFromSourceDB.SS) Then

                Dim lLifecycleName = GetLifeCycleName()
                Dim lStatusName = GetStatusName()

                Dim lErrorDescription As String = String.Format("{0} is not transferable because there is no transition from status ""{1}"" to status ""{1}"" in life-cycle ""{2}"" in the target database.",
                                                                SourceSyncObjectDTO.GetIdentityInformation(),
                                                                lStatusName,
                                                                lLifecycleName)

                Logger.Instance.Error(lErrorDescription)
                Throw New SynchronizationException(lErrorDescription)
            End If

            ' Its return value is not inspected here, so it is called for its own checks.
            OperationalLifecycleExists()

            ' Check if exists corresponding object in the Target Database
            If Not ObjectFromTargetDB Is Nothing Then
                If ObjectFromTargetDB.TRANSFERRED <> NullableBool.Yes Then
                    Logger.Instance.ErrorFormat("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation())
                    Throw New SynchronizationException("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation())
                ElseIf ObjectFromTargetDB.VERSION > ObjectFromSourceDB.VERSION Then
                    Logger.Instance.Error(String.Format("{0} is not transferable because version from target database ({1}) is higher then the one from the source database ({2}).", SourceSyncObjectDTO.GetIdentityInformation(), ObjectFromTargetDB.VERSION.ToString("."), ObjectFromSourceDB.VERSION.ToString(".")))
                    Throw New SynchronizationException(String.Format("{0} is not transferable because version from target database ({1}) is higher then the one from the source database ({2}).", SourceSyncObjectDTO.GetIdentityInformation(), ObjectFromTargetDB.VERSION.ToString("."), ObjectFromSourceDB.VERSION.ToString(".")))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Resolves the source status's description, or returns Nothing when SS has no value. It is
        ''' used only inside error messages.
        ''' </summary>
        Private Function GetStatusName() As String
            Dim retVal As String = Nothing

            If ObjectFromSourceDB.SS.HasValue Then
                Dim lSrcStatus = SourceUnitOfWork.StatusesRepository.Read().Where(Function(x) x.SS = ObjectFromSourceDB.SS.Value).FirstOrDefault()

                retVal = lSrcStatus.DESCRIPTION
            End If

            Return retVal
        End Function

        ''' <summary>
        ''' Resolves the source life-cycle's description by LC alone; the version is not part of the
        ''' match. Returns Nothing when LC has no value.
        ''' </summary>
        Private Function GetLifeCycleName() As String
            Dim retVal As String = Nothing

            If ObjectFromSourceDB.LC.HasValue Then
                Dim lSrcLifeCycle = SourceUnitOfWork.LifeCycleRepository.Read().Where(Function(x) x.LC = ObjectFromSourceDB.LC.Value).FirstOrDefault()

                retVal = lSrcLifeCycle.DESCRIPTION
            End If

            Return retVal
        End Function

        ''' <summary>
        ''' Method for deactivating the old object in the target database.
        ''' </summary>
        Public Overrides Sub DeactivateOldObjectInTargetDatabase()
            ' Deactivation happens only when a target copy exists and is active. An absent or
            ' inactive target copy is left alone.
            If Not (ObjectFromTargetDB Is Nothing) AndAlso
                ObjectFromTargetDB.ACTIVE = NullableBool.Yes Then
                StatusModifierApi.DeactivateOldObject(ObjectFromTargetDB)
            End If
        End Sub

        ''' <summary>
        ''' Fills the shared audit fields: who from the executor's US and USERNAME, a text naming
        ''' both databases, a UTC timestamp, and zero TR_SEQ and EV_SEQ. Entity-specific fields are
        ''' then filled in before the row is saved through the history repository.
        ''' </summary>
        Private Sub AddAuditTrail(ByVal aObject As T, ByVal aWho As RndvUs, ByVal aSourceDBName As String, ByVal aTargetDBName As String)
            Logger.Instance.Info("Generating and saving audit message for transfer operation.")

            Dim lAuditEntity As THistory = New THistory()

            lAuditEntity.WHO = aWho.US
            lAuditEntity.WHO_DESCRIPTION = aWho.USERNAME
            lAuditEntity.WHAT_DESCRIPTION = String.Format("Transfered object from {0} to {1}.", aSourceDBName, aTargetDBName)
            lAuditEntity.LOGDATE = DateTimeOffset.UtcNow
            lAuditEntity.TR_SEQ = 0
            lAuditEntity.EV_SEQ = 0

            Me.SetSpecificHistoryEntityProperties(aObject, lAuditEntity)
            TargetObjectHistoryRepository.Create(lAuditEntity)
        End Sub

        ''' <summary>
        ''' Caches results per life-cycle and version pair. The first call for a pair queries
        ''' SyncCommon and stores the answer, whether true or false; later calls with the same pair
        ''' return the stored answer after a linear scan of the list.
        ''' </summary>
        Private Function LifeCycleExistsInTargetDatabase(ByVal aLifeCycle As Decimal, ByVal aLifeCycleVersion As Decimal) As Boolean
            Dim lCheckingItem = mLifeCycleCheckerInTargetDatabaseCache.FirstOrDefault(Function(x) x.LifeCycle = aLifeCycle AndAlso
                                                                                              x.LifeCycleVersion = aLifeCycleVersion)

            If lCheckingItem Is Nothing Then
                Dim lExists = SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, aLifeCycle, aLifeCycleVersion)
                mLifeCycleCheckerInTargetDatabaseCache.Add(New LifeCycleCheckerCacheItem() With {
                                                                                                    .Exists = lExists,
                                                                                                    .LifeCycle = aLifeCycle,
                                                                                                    .LifeCycleVersion = aLifeCycleVersion})
                Return lExists
            Else
                Return lCheckingItem.Exists
            End If
        End Function

        ''' <summary>
        ''' Caches results the same way, keyed by life-cycle, version and status. Status is stored
        ''' from a non-null Decimal, so Status.Value in the lookup always has a value for entries
        ''' added here.
        ''' </summary>
        Private Function SelfTargetingLifeCycleTransitionExistsInTargetDatabase(ByVal aLifeCycle As Decimal, ByVal aLifeCycleVersion As Decimal, ByVal aStatus As Decimal) As Boolean
            Dim lCheckingItem = mSelfTargetingLifeCycleTransitionCheckerInTargetDatabaseCache.FirstOrDefault(Function(x) x.LifeCycle = aLifeCycle AndAlso
                                                                                                                         x.LifeCycleVersion = aLifeCycleVersion AndAlso
                                                                                                                         x.Status.Value = aStatus)

            If lCheckingItem Is Nothing Then
                Dim lExists = SyncCommon.DoesSelfTargetingTransitionExist(SourceUnitOfWork, TargetUnitOfWork, aLifeCycle, aLifeCycleVersion, aStatus)
                mSelfTargetingLifeCycleTransitionCheckerInTargetDatabaseCache.Add(New SelfTargetingLifeCycleTransitionCheckerCacheItem() With {
                                                                                                                                                .Exists = lExists,
                                                                                                                                                .LifeCycle = aLifeCycle,
                                                                                                                                                .LifeCycleVersion = aLifeCycleVersion,
                                                                                                                                                .Status = aStatus})
                Return lExists
            Else
                Return lCheckingItem.Exists
            End If
        End Function


        ''' <summary>
        ''' One cached answer from LifeCycleExistsInTargetDatabase.
        ''' </summary>
        Private Class LifeCycleCheckerCacheItem
            Public Property LifeCycle As Decimal
            Public Property LifeCycleVersion As Decimal

            Public Property Exists As Boolean
        End Class

        ''' <summary>
        ''' One cached answer from SelfTargetingLifeCycleTransitionExistsInTargetDatabase.
        ''' </summary>
        Private Class SelfTargetingLifeCycleTransitionCheckerCacheItem
            Public Property LifeCycle As Decimal
            Public Property LifeCycleVersion As Decimal
            Public Property Status As Decimal?

            Public Property Exists As Boolean
        End Class

    End Class
End Namespace
