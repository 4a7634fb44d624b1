' Synchronizes one versioned, lifecycle-driven configuration entity from a source database into a
' target database, building on GenericTransferObject. CheckTransferability validates the source
' object, the target's lifecycle, status, self-transition and any existing target copy.
' CheckIfMustBeTransfered skips objects whose versions already match. Transfer then maps lifecycle
' and status ids to the target, writes the object and its language entities, and adds an audit
' history row and a completion event. Subclasses supply the history repository and history fields,
' and may map operational lifecycles and access rights. Context ids are matched across the
' databases by description and kept in TargetContextId.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Namespace TransferObjects
Partial Public MustInherit Class GenericTransferObjectWithversioning(Of T As {Class, IEntityWithLifecycle, IConfigurationalEntityWithVersioning, IDeactivatableEntity,
                                                             IHasSequence, ITransferableEntity, IStatusChangingConfigurationEntity},
                                                                THistory As {Class, IEntity, History.IStandardAuditEntity, New})
    Inherits GenericTransferObject(Of T)

#Region "Class structures"
    ''' <summary>
    ''' Cached answer to whether a source lifecycle id and version exist on the target, so that
    ''' repeated checks for the same pair do not query again.
    ''' </summary>
    Private Class LifeCycleCheckerCacheItem
        Public Property LifeCycle As Decimal
        Public Property LifeCycleVersion As Decimal
        Public Property Exists As Boolean
    End Class

    ''' <summary>
    ''' Same cache idea as LifeCycleCheckerCacheItem, with the status added to the key, for the
    ''' status-to-same-status transition check.
    ''' </summary>
    Private Class SelfTargetingLifeCycleTransitionCheckerCacheItem
        Public Property LifeCycle As Decimal
        Public Property LifeCycleVersion As Decimal
        Public Property Status As Decimal?
        Public Property Exists As Boolean
    End Class
#End Region

#Region "Variables"
    ''' <summary>
    ''' Both lists are created anew at the start of Transfer, so cached answers last for one
    ''' transfer only. The lookup functions below use them and need Transfer to have run first,
    ''' because the lists are Nothing until then.
    ''' </summary>
    Private mLifeCycleCheckerInTargetDatabaseCache As List(Of LifeCycleCheckerCacheItem)
    Private mSelfTargetingLifeCycleTransitionCheckerInTargetDatabaseCache As List(Of SelfTargetingLifeCycleTransitionCheckerCacheItem)
#End Region

#Region "Properties"
    ''' <summary>
    ''' Target-side id of the object's context. It is set only by ContextExistsInTargetDb or
    ''' ResolveTargetContext and keeps its earlier value when those find no context above 0.
    ''' </summary>
    Protected Property TargetContextId As Decimal
#End Region

#Region "MustOverride Methods"
    ''' <summary>
    ''' Repository that AddAuditTrail writes the transfer history row into.
    ''' </summary>
    Protected MustOverride ReadOnly Property TargetObjectHistoryRepository As Model.Repo.Interfaces.IRepository(Of THistory)
    ''' <summary>
    ''' Called by AddAuditTrail after WHO, WHAT_DESCRIPTION, LOGDATE and the sequence fields are
    ''' set, so the subclass can link the row to the entity before it is saved.
    ''' </summary>
    Protected MustOverride Sub SetSpecificHistoryEntityProperties(ByVal aTargetEntity As T, ByVal aTargetHistoryEntity As THistory)
#End Region

#Region "Virtual Methods"
    ''' <summary>
    ''' Maps the lifecycles of the object's other kinds (a request type's request lifecycle, ...) to the target's.
    ''' </summary>
    Protected Overridable Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As T)
    End Sub

    ''' <summary>
    ''' Hook called by Transfer with the source entity after the object and its audit row are
    ''' written. The default does nothing.
    ''' </summary>
    Protected Overridable Sub GetAccessRights(ByVal aSourceEntity As T)
    End Sub
#End Region

#Region "Construction"
    ''' <summary>
    ''' The status API is kept here because DeactivateOldObjectInTargetDatabase relies on it.
    ''' Everything else goes to the base class.
    ''' </summary>
    Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO, ByVal aSourceUoW As Model.Repo.Interfaces.IUnitOfWork, ByVal aTargetUoW As Model.Repo.Interfaces.IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aStatusModifierApi As IStatusModifierApi, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)

        Me.StatusModifierApi = aStatusModifierApi
    End Sub

    ''' <summary>
    ''' Leaves the units of work, SyncCommon and StatusModifierApi unset. Only an empty
    ''' SyncObjectDTO is provided, so identity information can be formatted.
    ''' </summary>
    Public Sub New()
        SourceSyncObjectDTO = New SyncObjectDTO
    End Sub
#End Region

    ''' <summary>
    ''' Runs after the base handling and copies the source's language entities onto the new target
    ''' object. Both objects are cast with CType, so T must implement IHasLanguageEntity, or an
    ''' InvalidCastException is thrown.
    ''' </summary>
    Protected Overrides Sub AfterObjectIsCreated(aDestinationObject As T)
        MyBase.AfterObjectIsCreated(aDestinationObject)

        TransferLanguageEntities(CType(ObjectFromSourceDB, IHasLanguageEntity), CType(aDestinationObject, IHasLanguageEntity))
    End Sub

    Protected Overrides Sub AfterObjectIsUpdated(aDestinationObject As T)
        MyBase.AfterObjectIsUpdated(aDestinationObject)
    End Sub

    ''' <summary>
    ''' Signals failure only by throwing and returns True otherwise. Entities without
    ''' IEntityWithContext, or with a CONTEXT of 0 or below, pass without setting TargetContextId.
    ''' For example, source context 5 described "Lab" maps to the target context described "Lab",
    ''' and that context's id goes into TargetContextId.
    ''' </summary>
    Protected Function ContextExistsInTargetDb() As Boolean
        If GetType(IEntityWithContext).IsAssignableFrom(ObjectFromSourceDB.GetType) Then

            With CType(ObjectFromSourceDB, IEntityWithContext)
                If .CONTEXT > 0 Then
                    ' Contexts are matched by DESCRIPTION because ids differ between databases.
                    ' The source row is read first only to learn its description.
                    Dim lSourceContext = SourceUnitOfWork.context.Read().Where(Function(x) x.CONTEXT = .CONTEXT)
                    If lSourceContext IsNot Nothing AndAlso lSourceContext.Count > 0 Then
                        Dim lDescription = lSourceContext.First.DESCRIPTION
                        Dim lTargetContext = TargetUnitOfWork.context.Read().Where(Function(x) x.DESCRIPTION.Equals(lDescription))
                        If lTargetContext Is Nothing OrElse lTargetContext.Count = 0 Then
                            Common.Logger.Instance.ErrorFormat("Context with description ""{0}"" of {1} was not found in target database.", lSourceContext.First.DESCRIPTION, SourceSyncObjectDTO.GetIdentityInformation)
                            Throw New SynchronizationException("Context with description ""{0}"" of {1} was not found in target database.", lSourceContext.First.DESCRIPTION, SourceSyncObjectDTO.GetIdentityInformation)
                        Else
                            ' If several target contexts share the description, the first one
                            ' returned is used.
                            TargetContextId = lTargetContext.First.CONTEXT
                        End If
                    Else
                        Common.Logger.Instance.ErrorFormat("Context with id ""{0}"" of {1} was not found in source database.", .CONTEXT, SourceSyncObjectDTO.GetIdentityInformation)
                        Throw New SynchronizationException("Context with id ""{0}"" of {1} was not found in source database.", .CONTEXT.ToString, SourceSyncObjectDTO.GetIdentityInformation)
                    End If
                End If
            End With
        End If
        Return True
    End Function

    ''' <summary>
    ''' The version an association row names on the target: -1 (the active version) and no version
    ''' stay as they are, any other becomes the version of the associated object as written there.
    ''' </summary>
    Protected Shared Function AssociatedVersion(ByVal aSourceVersion As Decimal?, ByVal aTargetVersion As Decimal) As Decimal?
        ' Examples: source 5 and target 2 give 2; source -1 gives -1 whatever the target is; no
        ' source version gives no version.
        Return If(aSourceVersion.HasValue AndAlso aSourceVersion.Value <> -1, aTargetVersion, aSourceVersion)
    End Function

    ''' <summary>
    ''' ContextExistsInTargetDb's rule for the entities whose CONTEXT is no IEntityWithContext (sample
    ''' types, parameter profiles): a source context above 0 is found in the target by its DESCRIPTION and
    ''' its id kept in TargetContextId; a context missing on either side throws.
    ''' </summary>
    Protected Sub ResolveTargetContext(ByVal aSourceContext As Decimal?)
        ' No context, or one of 0 or below, leaves TargetContextId untouched and does not throw.
        If Not aSourceContext.HasValue OrElse aSourceContext.Value <= 0 Then Return
        Dim lContextId As Decimal = aSourceContext.Value
        Dim lSourceContext = SourceUnitOfWork.Context.Read().FirstOrDefault(Function(x) x.CONTEXT = lContextId)
        If lSourceContext Is Nothing Then
            Common.Logger.Instance.ErrorFormat("Context with id ""{0}"" of {1} was not found in source database.", lContextId, SourceSyncObjectDTO.GetIdentityInformation)
            Throw New SynchronizationException("Context with id ""{0}"" of {1} was not found in source database.", lContextId.ToString(), SourceSyncObjectDTO.GetIdentityInformation)
        End If
        Dim lDescription As String = lSourceContext.DESCRIPTION
        Dim lTargetContext = TargetUnitOfWork.Context.Read().FirstOrDefault(Function(x) x.DESCRIPTION.Equals(lDescription))
        If lTargetContext Is Nothing Then
            Common.Logger.Instance.ErrorFormat("Context with description ""{0}"" of {1} was not found in target database.", lDescription, SourceSyncObjectDTO.GetIdentityInformation)
            Throw New SynchronizationException("Context with description ""{0}"" of {1} was not found in target database.", lDescription, SourceSyncObjectDTO.GetIdentityInformation)
        End If
        TargetContextId = lTargetContext.CONTEXT
    End Sub

    ''' <summary>
    ''' Creates new object in target database.
    ''' </summary>
    Public Overrides Sub Transfer(aSyncExecutor As RndvUs, ByVal aSourceDBName As String, ByVal aTargetDBName As String)
        ' The caches are reset here so answers from an earlier Transfer on this instance are not
        ' reused.
        mLifeCycleCheckerInTargetDatabaseCache = New List(Of LifeCycleCheckerCacheItem)
        mSelfTargetingLifeCycleTransitionCheckerInTargetDatabaseCache = New List(Of SelfTargetingLifeCycleTransitionCheckerCacheItem)
        ' All id mapping happens on a shallow copy, so ObjectFromSourceDB keeps its source-side
        ' ids for the lookups made later in this method.
        NewTargetObjectToTransfer = GetSourceObjectShallowCopy()

        'Resolve life cycle and status IDs from source database to target database
        If NewTargetObjectToTransfer.LC.HasValue AndAlso NewTargetObjectToTransfer.LC_VERSION.HasValue Then
            ' Lifecycle is mapped only when both id and version are present. If the target has no
            ' matching lifecycle, both are set to 0 rather than left as the source ids.
            Dim lLifeCycle As RndvLc = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, NewTargetObjectToTransfer.LC, NewTargetObjectToTransfer.LC_VERSION
            )
            NewTargetObjectToTransfer.LC = If(lLifeCycle IsNot Nothing, lLifeCycle.LC, 0)
            NewTargetObjectToTransfer.LC_VERSION = If(lLifeCycle IsNot Nothing, lLifeCycle.VERSION, 0)
        End If

        If NewTargetObjectToTransfer.SS.HasValue Then
            ' Status ids are mapped the same way: the target's SS when found, 0 otherwise.
            Dim lStatus As RndvSs = SyncCommon.ResolveTargetStatus(SourceUnitOfWork, TargetUnitOfWork, NewTargetObjectToTransfer.SS)
            NewTargetObjectToTransfer.SS = If(lStatus IsNot Nothing, lStatus.SS, 0)
        End If

        ' Runs after the main lifecycle and status mapping, so overrides see target ids on the
        ' copy.
        ResolveOperationalLifecycle(NewTargetObjectToTransfer)

        ' The object counts as new only when neither the target database nor the local target set
        ' holds it. Only then does it get a fresh sequence from the target unit of work.
        If ObjectFromTargetDB Is Nothing AndAlso ObjectFromTargetLocal Is Nothing Then
            'if object does not exists in target database
            Common.Logger.Instance.Info(String.Format("{0} does not exist in the target database, it is going to be created.", SourceSyncObjectDTO.GetIdentityInformation))
            SetSpecificEntityProperties(NewTargetObjectToTransfer, TargetUnitOfWork.GetSequence(Of T))
        Else
            Common.Logger.Instance.Info(String.Format("{0} exists in the target database, it is going to be updated.", SourceSyncObjectDTO.GetIdentityInformation))
            ' For an existing object, the database copy is preferred over the local one as the
            ' source of its target-side properties.
            SetSpecificEntityProperties(NewTargetObjectToTransfer, If(ObjectFromTargetDB, ObjectFromTargetLocal))
        End If
        ' CheckTransferability rejects target objects whose TRANSFERRED is not TRUE, so marking it
        ' here lets a later sync update this object.
        NewTargetObjectToTransfer.TRANSFERRED = NullableBool.TRUE

        ' Create is used in both the new and the existing case, after which language entities, the
        ' audit row, access rights and the event follow in that order.
        TargetObjectRepository.Create(NewTargetObjectToTransfer)
        AfterObjectIsCreated(NewTargetObjectToTransfer)

        'create audit trail
        AddAuditTrail(NewTargetObjectToTransfer, aSyncExecutor, aSourceDBName, aTargetDBName)

        GetAccessRights(ObjectFromSourceDB)

        ' The completion event carries EventDetails only when they were set. Otherwise the plain
        ' overload is used.
        If EventDetails IsNot Nothing Then
            TargetUnitOfWork.InsertEvent(NewTargetObjectToTransfer, EventType.OBJECT_TRANSFER_COMPLETED, EventDetails)
        Else
            TargetUnitOfWork.InsertEvent(NewTargetObjectToTransfer, EventType.OBJECT_TRANSFER_COMPLETED)
        End If
    End Sub

    ''' <summary>
    ''' Equal VERSION values on source and target mean nothing to send, and False is returned. Any
    ''' other combination, including a missing target object, returns True.
    ''' </summary>
    Public Overridable Shadows Function CheckIfMustBeTransfered() As Boolean
        If ObjectFromSourceDB IsNot Nothing AndAlso
           ObjectFromTargetDB IsNot Nothing AndAlso
           ObjectFromTargetDB.VERSION = ObjectFromSourceDB.VERSION Then
            ' On a skip, the existing target object stands in as the transfer result, unless one
            ' was already prepared.
            If NewTargetObjectToTransfer Is Nothing Then
                NewTargetObjectToTransfer = ObjectFromTargetDB
            End If
            Common.Logger.Instance.Info(String.Format("Skipped synchronization of {0}. No changes were detected.", SourceSyncObjectDTO.GetIdentityInformation))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks run in a fixed order, and the first failure logs and throws a
    ''' SynchronizationException. The order is: source present and active, lifecycle and status on
    ''' the target, the self-transition, operational lifecycles, then the existing target copy.
    ''' </summary>
    Public Overrides Sub CheckTransferability()
        'Exception if object does not exist in source DB
        If ObjectFromSourceDB Is Nothing Then
            Common.Logger.Instance.ErrorFormat("{0} not found.", SourceSyncObjectDTO.GetIdentityInformation)
            Throw New SynchronizationException("{0} not found.", SourceSyncObjectDTO.GetIdentityInformation)
        End If

        ' Only objects whose ACTIVE is TRUE may be sent. A Nothing or FALSE value fails this
        ' check.
        If ObjectFromSourceDB.ACTIVE <> NullableBool.TRUE Then
            Common.Logger.Instance.ErrorFormat("{0} is not transferable because source object is not active.", SourceSyncObjectDTO.GetIdentityInformation)
            Throw New SynchronizationException("{0} is not transferable because source object is not active.", SourceSyncObjectDTO.GetIdentityInformation)
        End If


        'Resolve required lifecycle id from source db in target db
        If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.LC, ObjectFromSourceDB.LC_VERSION) Then
            ' The message names the lifecycle by its source description, because its id has no
            ' meaning on the target.
            Dim lLifeCycleName As String = GetLifeCycleName()
            Dim lMessage As String = String.Format("{0} is not transferable: Required Life-cycle with short description = {1} and version = {2} does not exist on the target database.", SourceSyncObjectDTO.GetIdentityInformation, lLifeCycleName, ObjectFromSourceDB.LC_VERSION)
            Common.Logger.Instance.Error(lMessage)
            Throw New SynchronizationException(lMessage)
        End If

        'Resolve required status id from source db in target db
        If Not SyncCommon.StatusExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SS) Then
            Dim lStatusName As String = GetStatusName()
            Dim lMessage As String = String.Format("{0} is not transferable: Required Status with id = {1} does not exist on the target database.", SourceSyncObjectDTO.GetIdentityInformation, lStatusName)
            Common.Logger.Instance.Error(lMessage)
            Throw New SynchronizationException(lMessage)
        End If

        'check if during the lc and s there is a self transition if not throw exception
        If Not SyncCommon.DoesSelfTargetingTransitionExist(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.LC, ObjectFromSourceDB.LC_VERSION, ObjectFromSourceDB.SS) Then
            Dim lLifeCycleName As String = GetLifeCycleName()
            Dim lStatusName As String = GetStatusName()
            Dim lMessage As String = String.Format("{0} is not transferable because there is no transition from status ""{1}"" to status ""{1}"" in life-cycle ""{2}"" in the target database.",
                                                   SourceSyncObjectDTO.GetIdentityInformation,
                                                   lStatusName,
                                                   lLifeCycleName)
            Common.Logger.Instance.Error(lMessage)
            Throw New SynchronizationException(lMessage)
        End If

        ' Overridable check for the operational lifecycles that ResolveOperationalLifecycle maps
        ' later.
        OperationalLifecycleExists()

        ' These checks apply only when the object already exists on the target. Equal versions
        ' pass here and are skipped later by CheckIfMustBeTransfered.
        If ObjectFromTargetDB IsNot Nothing Then
            'exception if object in target db is updated by the user
            If ObjectFromTargetDB.TRANSFERRED <> NullableBool.TRUE Then
                Common.Logger.Instance.ErrorFormat("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation)
                Throw New SynchronizationException("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation)
            End If

            'throw exception if version in target database is higher then the version from source database
            If ObjectFromTargetDB.VERSION > ObjectFromSourceDB.VERSION Then
                ' For example, target VERSION 3 against source VERSION 2 stops the transfer, so a
                ' newer target version is never overwritten.
                Common.Logger.Instance.Error(String.Format("{0} is not transferable because version from target database ({1}) is higher then the one from the source database ({2}).", SourceSyncObjectDTO.GetIdentityInformation, ObjectFromTargetDB.VERSION.ToString("."c), ObjectFromSourceDB.VERSION.ToString("."c)))
                Throw New SynchronizationException(String.Format("{0} is not transferable because version from target database ({1}) is higher then the one from the source database ({2}).", SourceSyncObjectDTO.GetIdentityInformation, ObjectFromTargetDB.VERSION.ToString("."c), ObjectFromSourceDB.VERSION.ToString("."c)))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the status description from the source database, for use in error messages.
    ''' </summary>
    Private Function GetStatusName() As String
        If ObjectFromSourceDB.SS.HasValue Then
            Return SourceUnitOfWork.StatusesRepository.Read().Where(Function(x) x.SS = ObjectFromSourceDB.SS.Value).FirstOrDefault().DESCRIPTION
        End If
    End Function

    ''' <summary>
    ''' Reads the lifecycle description from the source database, for use in error messages.
    ''' </summary>
    Private Function GetLifeCycleName() As String
        If ObjectFromSourceDB.LC.HasValue Then
            Return SourceUnitOfWork.LifeCycleRepository.Read().Where(Function(x) x.LC = ObjectFromSourceDB.LC.Value).FirstOrDefault().DESCRIPTION
        End If
    End Function

    ''' <summary>
    ''' Only an active existing target object is deactivated. A missing or already inactive one is
    ''' left alone.
    ''' </summary>
    Public Overrides Sub DeactivateOldObjectInTargetDatabase()
        If ObjectFromTargetDB IsNot Nothing AndAlso ObjectFromTargetDB.ACTIVE = NullableBool.TRUE Then
            StatusModifierApi.DeactivateOldObject(ObjectFromTargetDB)
        End If
    End Sub

    ''' <summary>
    ''' Writes one history row per transfer, recording the executing user and both database names.
    ''' TR_SEQ and EV_SEQ are set to 0 and LOGDATE to the current UTC time.
    ''' </summary>
    Private Sub AddAuditTrail(ByVal aObject As T, ByVal aWho As RndvUs, ByVal aSourceDBName As String, ByVal aTargetDBName As String)
        Common.Logger.Instance.Info("Generating and saving audit message for transfer operation.")
        Dim lHistory As THistory = New THistory With {
            .WHO = aWho.US,
            .WHO_DESCRIPTION = aWho.USERNAME,
            .WHAT_DESCRIPTION = String.Format("Transfered object from {0} to {1}.", aSourceDBName, aTargetDBName),
            .LOGDATE = DateTimeOffset.UtcNow,
            .TR_SEQ = 0,
            .EV_SEQ = 0
        }

        SetSpecificHistoryEntityProperties(aObject, lHistory)

        TargetObjectHistoryRepository.Create(lHistory)
    End Sub

    ''' <summary>
    ''' The first call for a lifecycle id and version asks SyncCommon and stores the result, whether
    ''' True or False. Later calls with the same pair return the stored answer.
    ''' </summary>
    Private Function LifeCycleExistsInTargetDatabase(ByVal aLifeCycle As Decimal, aLifeCycleVersion As Decimal) As Boolean
        Dim lCacheResult = mLifeCycleCheckerInTargetDatabaseCache.FirstOrDefault(Function(x) x.LifeCycle = aLifeCycle AndAlso x.LifeCycleVersion = aLifeCycleVersion)
        If lCacheResult Is Nothing Then
            Dim lResult As Boolean = SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, aLifeCycle, aLifeCycleVersion)
            mLifeCycleCheckerInTargetDatabaseCache.Add(New LifeCycleCheckerCacheItem With {.LifeCycle = aLifeCycle, .LifeCycleVersion = aLifeCycleVersion, .Exists = lResult})
            Return lResult
        Else
            Return lCacheResult.Exists
        End If
    End Function

    ''' <summary>
    ''' Memoizes DoesSelfTargetingTransitionExist per lifecycle, version and status in the same way
    ''' as LifeCycleExistsInTargetDatabase.
    ''' </summary>
    Private Function SelfTargetingLifeCycleTransitionExistsInTargetDatabase(ByVal aLifeCycle As Decimal, aLifeCycleVersion As Decimal, aStatus As Decimal) As Boolean
        Dim lCacheResult = mSelfTargetingLifeCycleTransitionCheckerInTargetDatabaseCache.FirstOrDefault(Function(x) x.LifeCycle = aLifeCycle AndAlso x.LifeCycleVersion = aLifeCycleVersion AndAlso x.Status.Value = aStatus)
        If lCacheResult Is Nothing Then
            Dim lResult As Boolean = SyncCommon.DoesSelfTargetingTransitionExist(SourceUnitOfWork, TargetUnitOfWork, aLifeCycle, aLifeCycleVersion, aStatus)
            mSelfTargetingLifeCycleTransitionCheckerInTargetDatabaseCache.Add(New SelfTargetingLifeCycleTransitionCheckerCacheItem With {.LifeCycle = aLifeCycle, .LifeCycleVersion = aLifeCycleVersion, .Status = aStatus, .Exists = lResult})
            Return lResult
        Else
            Return lCacheResult.Exists
        End If
    End Function

End Class
End Namespace
