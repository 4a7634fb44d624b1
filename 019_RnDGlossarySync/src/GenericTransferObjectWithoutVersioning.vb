' Copies unversioned glossary entities from a source database to a target database and writes one
' audit history row per transfer. CheckTransferability rejects invalid source and target pairs.
' CheckIfMustBeTransfered and CheckIfModified decide whether an existing target needs work.
' Transfer then either builds a shallow copy of the source and creates it in the target, or
' updates the existing target object. Subclasses provide the history repository, the field-level
' update and the history keys. They share NewTargetObjectToTransfer with this base as the object
' being built or updated.
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Exceptions

''' <summary>
''' T must carry lifecycle, active, sequence and transfer fields. THistory needs a parameterless
''' constructor because AddAuditTrail creates it with New.
''' </summary>
Public MustInherit Class GenericTransferObjectWithoutVersioning(Of T As {Class, IEntityWithLifecycle, IDeactivatableEntity, IHasSequence, ITransferableEntityWithoutVersioning}, THistory As {New, Class, RnD.Common.IEntity, IStandardAuditEntity})

    Inherits TransferObjects.GenericTransferObject(Of T)

#Region "MustOverride Methods"

    ''' <summary>
    ''' Repository that receives the audit row built in AddAuditTrail.
    ''' </summary>
    Protected MustOverride ReadOnly Property TargetObjectHistoryRepository As Model.Repo.Interfaces.IRepository(Of THistory)

    ''' <summary>
    ''' Called only from the update branch of Transfer, after NewTargetObjectToTransfer points at
    ''' the target object and before TRANSFERRED is forced to Yes and Update runs.
    ''' </summary>
    Protected MustOverride Sub UpdateTargetObject()

    ''' <summary>
    ''' Runs after the shared audit columns are filled, so implementations add only the entity key
    ''' and action code.
    ''' </summary>
    Protected MustOverride Sub SetSpecificHistoryEntityProperties(ByVal aTargetEntity As T, ByVal aTargetHistoryEntity As THistory)


#End Region

#Region "Constructors"

    Public Sub New(aSourceSyncObjectDTO As BusinessLayer.Interfaces.Model.SyncObjectDTO, aSourceUoW As Model.Repo.Interfaces.IUnitOfWork, aTargetUoW As Model.Repo.Interfaces.IUnitOfWork, aSyncCommon As Interfaces.ISyncCommon, aLanguageEntityTransferer As Interfaces.ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
    End Sub

    ''' <summary>
    ''' Creates only an empty DTO so identity logging has an object to call. No units of work or
    ''' helpers are passed to the base here.
    ''' </summary>
    Public Sub New()
        SourceSyncObjectDTO = New BusinessLayer.Interfaces.Model.SyncObjectDTO
    End Sub

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Returns False if either timestamp is missing. Returns True only when the short descriptions
    ''' match, the target is flagged transferred and the timestamps differ in either direction.
    ''' Example: source 10:05 and target 10:00 gives Compare = 1, so True; equal times give 0, so
    ''' False.
    ''' </summary>
    Protected Overrides Function CheckIfModified() As Boolean

        If Not (Me.ObjectFromSourceDB.LAST_MODIFIED.HasValue AndAlso Me.ObjectFromTargetDB.LAST_MODIFIED.HasValue) Then
            Return False
        End If

        ' DateTimeOffset.Compare compares instants, so the same moment in different offsets yields
        ' 0.
        Dim lastModifiedSyncResult = DateTimeOffset.Compare(Me.ObjectFromSourceDB.LAST_MODIFIED.Value,
                                                            Me.ObjectFromTargetDB.LAST_MODIFIED.Value)
        Return Me.ObjectFromSourceDB.SHORT_DESC = Me.ObjectFromTargetDB.SHORT_DESC AndAlso
                Me.ObjectFromTargetDB.TRANSFERRED = NullableBool.Yes AndAlso
               lastModifiedSyncResult <> 0
    End Function

    Public Overrides Sub Transfer(aSyncExecutor As Model.EF.RndvUs, aSourceDBName As String, aTargetDBName As String)
        If Me.ObjectFromTargetDB Is Nothing Then
            ' A new instance filled from source values, so the source entity itself is not passed
            ' to the target repository.
            NewTargetObjectToTransfer = GetSourceObjectShallowCopy()

            ' The copy still holds source lifecycle and status ids, and they must be mapped to
            ' target ids before Create.
            ResolveTargetLifeCycleAndStatus()

            NewTargetObjectToTransfer.TRANSFERRED = NullableBool.Yes
            Logger.Instance.Info($"{Me.SourceSyncObjectDTO.GetIdentityInformation} does not exist in the target database, it is going to be created.")

            ' Without a local object, the key comes from the target sequence and the object is
            ' created. Otherwise the local object's key is copied and no Create is issued here.
            If ObjectFromTargetLocal Is Nothing Then
                Logger.Instance.Info($"{Me.SourceSyncObjectDTO.GetIdentityInformation} does not exist in the target database, it is going to be created.")

                SetSpecificEntityProperties(NewTargetObjectToTransfer, Me.TargetUnitOfWork.GetSequence(Of T))

                TargetObjectRepository.Create(NewTargetObjectToTransfer)

                AfterObjectIsCreated(NewTargetObjectToTransfer)
            Else
                Logger.Instance.Info($"{Me.SourceSyncObjectDTO.GetIdentityInformation} exists in the target database, it is going to be updated.")

                SetSpecificEntityProperties(NewTargetObjectToTransfer, ObjectFromTargetLocal)
            End If

        Else
            ' The update branch edits the target entity itself rather than a copy.
            NewTargetObjectToTransfer = ObjectFromTargetDB

            UpdateTargetObject()
            NewTargetObjectToTransfer.TRANSFERRED = NullableBool.Yes
            Logger.Instance.Info($"{Me.SourceSyncObjectDTO.GetIdentityInformation} exists in the target database, it is going to be updated.")
            TargetObjectRepository.Update(NewTargetObjectToTransfer)
            AfterObjectIsUpdated(NewTargetObjectToTransfer)
        End If

        ' Reached from every branch, so each Transfer call writes exactly one history row.
        AddAuditTrail(NewTargetObjectToTransfer, aSyncExecutor, aSourceDBName, aTargetDBName)

        ' Hook with an empty default, given the source entity.
        GetAccessRights(ObjectFromSourceDB)

        If EventDetails IsNot Nothing Then
            TargetUnitOfWork.InsertEvent(NewTargetObjectToTransfer, EventType.LoadedFromEF, EventDetails)
        End If
    End Sub

    ''' <summary>
    ''' Returns True whenever the source or target is missing, leaving those cases to
    ''' CheckTransferability and Transfer. With both present, the result is CheckIfModified.
    ''' </summary>
    Public Overrides Function CheckIfMustBeTransfered() As Boolean
        If ObjectFromSourceDB IsNot Nothing AndAlso ObjectFromTargetDB IsNot Nothing Then

            If NewTargetObjectToTransfer Is Nothing Then 'object will be updating only
                Me.NewTargetObjectToTransfer = Me.ObjectFromTargetDB
            End If

            Logger.Instance.Info($"Skipped synchronization of {Me.SourceSyncObjectDTO.GetIdentityInformation}. No changes were detected.")

            Return CheckIfModified()

        End If

        Return True
    End Function

    ''' <summary>
    ''' Csak abban az esetben terjeszthető egy objektum, ha az aktív állapotú, és ha van azonos nevű céloldali objektum, akkor az csak terjesztett objektum lehet.
    ''' </summary>
    Public Overrides Sub CheckTransferability()
        If ObjectFromSourceDB Is Nothing Then
            Logger.Instance.ErrorFormat("{0} not found.", Me.SourceSyncObjectDTO.GetIdentityInformation())
            Throw New SynchronizationException("{0} not found.", Me.SourceSyncObjectDTO.GetIdentityInformation())
        End If

        If Not (ObjectFromSourceDB.ACTIVE = NullableBool.Yes) Then
            Logger.Instance.ErrorFormat("{0} is not transferable because source object is not active.", Me.SourceSyncObjectDTO.GetIdentityInformation())
            Throw New SynchronizationException("{0} is not transferable because source object is not active.", Me.SourceSyncObjectDTO.GetIdentityInformation())
        End If

        If ObjectFromTargetDB IsNot Nothing Then
            If Not (ObjectFromTargetDB.TRANSFERRED = NullableBool.Yes) Then
                Logger.Instance.ErrorFormat("{0} is not transferable because target object is not a transferred object.", Me.SourceSyncObjectDTO.GetIdentityInformation())
                Throw New SynchronizationException("{0} is not transferable because target object is not a transferred object.", Me.SourceSyncObjectDTO.GetIdentityInformation())
            End If
        End If
    End Sub

#End Region

#Region "Virtual Methods"

    ''' <summary>
    ''' Empty by default; subclasses override it to act after the audit row is added.
    ''' </summary>
    Protected Overridable Sub GetAccessRights(aSourceEntity As T)
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' WHO and WHO_DESCRIPTION come from the executing user. LOGDATE is UTC. TR_SEQ and EV_SEQ are
    ''' fixed at 0 before the subclass sets the key and action.
    ''' </summary>
    Private Sub AddAuditTrail(aObject As T, aWho As Model.EF.RndvUs, aSourceDBName As String, aTargetDBName As String)

        Logger.Instance.Info("Generating and saving audit message for transfer operation.")

        Dim histObject = New THistory() With {
            .WHO = aWho.US,
            .WHO_DESCRIPTION = aWho.USERNAME,
            .WHAT_DESCRIPTION = String.Format("Transfered object from {0} to {1}.", aSourceDBName, aTargetDBName),
            .LOGDATE = DateTimeOffset.UtcNow,
            .TR_SEQ = 0,
            .EV_SEQ = 0
        }

        SetSpecificHistoryEntityProperties(aObject, histObject)

        TargetObjectHistoryRepository.Create(histObject)
    End Sub

    ''' <summary>
    ''' LC and LC_VERSION are mapped only when both have values. A missing target match sets both to
    ''' 0; for example, source LC 5 version 2 with no counterpart becomes LC 0, version 0. SS is
    ''' mapped on its own the same way, falling back to 0.
    ''' </summary>
    Private Sub ResolveTargetLifeCycleAndStatus()
        If NewTargetObjectToTransfer.LC.HasValue AndAlso NewTargetObjectToTransfer.LC_VERSION.HasValue Then
            Dim targetLifeCycle = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork,
                                                                  NewTargetObjectToTransfer.LC,
                                                                  NewTargetObjectToTransfer.LC_VERSION)
            NewTargetObjectToTransfer.LC = If(targetLifeCycle Is Nothing, 0, targetLifeCycle.LC)
            NewTargetObjectToTransfer.LC_VERSION = If(targetLifeCycle Is Nothing, 0, targetLifeCycle.VERSION)
        End If

        If NewTargetObjectToTransfer.SS.HasValue Then
            Dim targetStatus = SyncCommon.ResolveTargetStatus(SourceUnitOfWork, TargetUnitOfWork,
                                                            NewTargetObjectToTransfer.SS)
            NewTargetObjectToTransfer.SS = If(targetStatus Is Nothing, 0, targetStatus.SS)
        End If
    End Sub

#End Region

End Class
