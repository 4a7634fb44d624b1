' Moves one sequence-keyed entity from a source unit of work to a target unit of work and records
' each transfer as a history row on the target. CheckTransferability throws when the source row is
' missing or when the existing target row was not produced by an earlier transfer.
' CheckIfMustBeTransfered then decides whether Transfer runs. Transfer creates the target from a
' shallow copy of the source, or updates the loaded target row in place through the derived
' UpdateTargetObject. Both paths end in AddAuditTrail. The steps share the base-class state
' ObjectFromSourceDB, ObjectFromTargetDB, ObjectFromTargetLocal and NewTargetObjectToTransfer.
Imports System.Data.Entity
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Glossary.Sync.Common
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

''' <summary>
''' THistory needs a parameterless constructor because AddAuditTrail creates the history row itself,
''' and it must expose the audit fields that AddAuditTrail fills.
''' </summary>
Public MustInherit Class GenericTransferObjectWithoutLifeCycle(Of T As {Class, ITransferableEntityWithoutLifeCycle, IHasSequence}, THistory As {Class, IEntity, History.IStandardAuditEntity, New})
    Inherits TransferObjects.GenericTransferObject(Of T)

    Public Sub New(aSourceSyncObjectDTO As BusinessLayer.Interfaces.Model.SyncObjectDTO, aSourceUoW As RnD.Model.Repo.Interfaces.IUnitOfWork, aTargetUoW As RnD.Model.Repo.Interfaces.IUnitOfWork, aSyncCommon As Interfaces.ISyncCommon, aLanguageEntityTransferer As Interfaces.ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
    End Sub
    ''' <summary>
    ''' Sets an empty DTO so that the logging calls to SourceSyncObjectDTO.GetIdentityInformation
    ''' have an object to work on.
    ''' </summary>
    Public Sub New()
        Me.SourceSyncObjectDTO = New BusinessLayer.Interfaces.Model.SyncObjectDTO
    End Sub
    ''' <summary>
    ''' Reports a change only when both timestamps exist, SHORT_DESC matches, the target is marked
    ''' TRANSFERRED and the timestamps differ in either direction. For example, source 10:05 and
    ''' target 10:00 give a comparison of 1, so the result is True. A missing LAST_MODIFIED on
    ''' either side gives False.
    ''' </summary>
    Protected Overrides Function CheckIfModified() As Boolean
        If ObjectFromSourceDB.LAST_MODIFIED.HasValue AndAlso
           ObjectFromTargetDB.LAST_MODIFIED.HasValue Then
            Dim lastModifyDateComparison As Integer = DateTimeOffset.Compare(ObjectFromSourceDB.LAST_MODIFIED.Value,
                                                                             ObjectFromTargetDB.LAST_MODIFIED.Value)

            Return (ObjectFromSourceDB.SHORT_DESC = ObjectFromTargetDB.SHORT_DESC AndAlso
                ObjectFromTargetDB.TRANSFERRED = NullableBool.Yes AndAlso
                lastModifyDateComparison <> 0)
        End If
        Return False
    End Function
    Public Overrides Sub Transfer(aSyncExecutor As RndvUs, aSourceDBName As String, aTargetDBName As String)
        If ObjectFromTargetDB Is Nothing Then
            ' The shallow copy still carries the source key; SetSpecificEntityProperties replaces
            ' it below before anything is written.
            Me.NewTargetObjectToTransfer = GetSourceObjectShallowCopy()
            Me.NewTargetObjectToTransfer.TRANSFERRED = NullableBool.Yes
            Logger.Instance.Info($"{SourceSyncObjectDTO.GetIdentityInformation()} does not exist in the target database, it is going to be created.")
            ' An entity already staged locally is not created again; the new copy only takes its
            ' key from that local entity.
            If ObjectFromTargetLocal Is Nothing Then
                Logger.Instance.Info($"{SourceSyncObjectDTO.GetIdentityInformation()} does not exist in the target database, it is going to be created.")
                ' A new row draws its key from the target sequence so that it does not reuse the
                ' source identifier.
                Me.SetSpecificEntityProperties(Me.NewTargetObjectToTransfer, Me.TargetUnitOfWork.GetSequence(Of T)())
                Me.TargetObjectRepository.Create(Me.NewTargetObjectToTransfer)
                Me.AfterObjectIsCreated(Me.NewTargetObjectToTransfer)
            Else
                Logger.Instance.Info($"{SourceSyncObjectDTO.GetIdentityInformation()} exists in the target database, it is going to be updated.")
                Me.SetSpecificEntityProperties(Me.NewTargetObjectToTransfer, If(ObjectFromTargetDB IsNot Nothing, ObjectFromTargetDB, ObjectFromTargetLocal))
            End If
        Else
            ' The update path edits the tracked target entity itself instead of a copy, so
            ' UpdateTargetObject writes straight onto it.
            Me.NewTargetObjectToTransfer = Me.ObjectFromTargetDB
            UpdateTargetObject()
            Me.NewTargetObjectToTransfer.TRANSFERRED = NullableBool.Yes
            Logger.Instance.Info($"{SourceSyncObjectDTO.GetIdentityInformation()} exists in the target database, it is going to be updated.")
            Me.TargetObjectRepository.Update(Me.NewTargetObjectToTransfer)
            Me.AfterObjectIsUpdated(Me.NewTargetObjectToTransfer)
        End If
        ' Both the create branch and the update branch record a history row.
        AddAuditTrail(Me.NewTargetObjectToTransfer, aSyncExecutor, aSourceDBName, aTargetDBName)
    End Sub
    ''' <summary>
    ''' Returns True when either side is missing, which leads to the create path. When both exist,
    ''' the result is CheckIfModified, and NewTargetObjectToTransfer is first set to the target row
    ''' so that later steps have an object to work on.
    ''' </summary>
    Public Overrides Function CheckIfMustBeTransfered() As Boolean
        If Not ObjectFromSourceDB Is Nothing AndAlso
            Not ObjectFromTargetDB Is Nothing Then
            If NewTargetObjectToTransfer Is Nothing Then
                NewTargetObjectToTransfer = ObjectFromTargetDB
            End If
            Logger.Instance.Info($"Skipped synchronization of {SourceSyncObjectDTO.GetIdentityInformation()}. No changes were detected.")
            Return CheckIfModified()
        End If
        Return True
    End Function
    ''' <summary>
    ''' Throws SynchronizationException so that the transfer stops before any write happens.
    ''' </summary>
    Public Overrides Sub CheckTransferability()
        If ObjectFromSourceDB Is Nothing Then
            Logger.Instance().ErrorFormat("{0} not found.", SourceSyncObjectDTO.GetIdentityInformation())
            Throw New Exceptions.SynchronizationException("{0} not found.", SourceSyncObjectDTO.GetIdentityInformation())
        End If
        If Not ObjectFromTargetDB Is Nothing Then
            If Not ObjectFromTargetDB.TRANSFERRED = NullableBool.Yes Then
                Logger.Instance().ErrorFormat("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation())
                Throw New Exceptions.SynchronizationException("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation())
            End If
        End If
    End Sub

    Protected MustOverride ReadOnly Property TargetObjectHistoryRepository As IRepository(Of THistory)
    Protected MustOverride Sub UpdateTargetObject()
    Protected MustOverride Sub SetSpecificHistoryEntityProperties(aTargetEntity As T, aTargetHistoryEntity As THistory)

    ''' <summary>
    ''' Fills the common audit fields, with TR_SEQ and EV_SEQ fixed at 0 and LOGDATE in UTC. The
    ''' derived class then sets the entity key and WHAT, and the row is passed to Create on the
    ''' target history repository.
    ''' </summary>
    Private Sub AddAuditTrail(aObject As T, aWho As RndvUs, aSourceDBName As String, aTargetDBName As String)
        Logger.Instance.Info("Generating and saving audit message for transfer operation.")
        Dim lHistoryEntity As New THistory With
        {
            .WHO = aWho.US,
            .WHO_DESCRIPTION = aWho.USERNAME,
            .WHAT_DESCRIPTION = $"Transfered object from {aSourceDBName} to {aTargetDBName}.",
            .LOGDATE = DateTimeOffset.UtcNow,
            .TR_SEQ = 0,
            .EV_SEQ = 0
        }
        Me.SetSpecificHistoryEntityProperties(aObject, lHistoryEntity)
        Me.TargetObjectHistoryRepository.Create(lHistoryEntity)
    End Sub

End Class
