' Copies entities that have no history from a source database to a target database, through the
' generic transfer flow. CheckTransferability rejects a missing source object, and it rejects a
' target object that is not marked TRANSFERRED. CheckIfMustBeTransfered decides whether any work
' is needed. Transfer then either builds a new target row from a shallow copy of the source or
' updates the existing row. Subclasses supply the copy, the key assignment, the repository and the
' CheckIfModified and UpdateTargetObject hooks.
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model


''' <summary>
''' Do not use this class for synchronization of entities, rather find another class implementing this one.
''' </summary>
''' <typeparam name="T">Type of Object used for synchronization</typeparam>
Public MustInherit Class GenericTransferObjectWithoutHistory(Of T As {Class, ITransferableEntity, IHasSequence})
    Inherits TransferObjects.GenericTransferObject(Of T)

    Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO,
                   ByVal aSourceUoW As RnD.Model.Repo.Interfaces.IUnitOfWork,
                   ByVal aTargetUoW As RnD.Model.Repo.Interfaces.IUnitOfWork,
                   ByVal aSyncCommon As Interfaces.ISyncCommon,
                   ByVal aLanguageEntityTransferer As Interfaces.ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
    End Sub


    ''' <summary>
    ''' Gives the parameterless form an empty SyncObjectDTO, so SourceSyncObjectDTO is not Nothing
    ''' after construction.
    ''' </summary>
    Public Sub New()
        Me.SourceSyncObjectDTO = New SyncObjectDTO
    End Sub
    ''' <summary>
    ''' Since objects in Classification Tables do not have History, always return false.
    ''' </summary>
    Protected Overrides Function CheckIfModified() As Boolean
        ' Returning False means that when both source and target objects exist,
        ' CheckIfMustBeTransfered reports that no transfer is needed, unless a subclass overrides
        ' this check.
        Return False
    End Function

    ''' <summary>
    ''' Sets the object properties and creates (or updates) it in the target database
    ''' </summary>
    Public Overrides Sub Transfer(aSyncExecutor As RndvUs, ByVal aSourceDBName As String, ByVal aTargetDBName As String)
        ' Create path: no target row exists in the database, so a copy of the source is built and
        ' marked TRANSFERRED, which a later CheckTransferability accepts.
        If ObjectFromTargetDB Is Nothing Then
            NewTargetObjectToTransfer = GetSourceObjectShallowCopy()
            NewTargetObjectToTransfer.TRANSFERRED = NullableBool.TRUE
            Logger.Instance.Info($"{SourceSyncObjectDTO.GetIdentityInformation()} does not exist in the target database, it is going to be created.")
            ' ObjectFromTargetLocal is checked as well, and a new row is only created when neither
            ' the database nor the target unit of work already holds the object.
            If ObjectFromTargetLocal Is Nothing Then
                Logger.Instance.Info($"{SourceSyncObjectDTO.GetIdentityInformation()} does not exist in the target database, it is going to be created.")

                ' The key comes from the target unit of work's sequence for T, so the new row gets
                ' an identifier from the target. In EqTpTransferObject this overwrites the EQ_TP
                ' copied from the source.
                SetSpecificEntityProperties(NewTargetObjectToTransfer, TargetUnitOfWork.GetSequence(Of T))
                TargetObjectRepository.Create(NewTargetObjectToTransfer)
                AfterObjectIsCreated(NewTargetObjectToTransfer)
            Else
                Logger.Instance.Info($"{SourceSyncObjectDTO.GetIdentityInformation()} exists in the target database, it is going to be updated.")
                ' ObjectFromTargetDB is Nothing in this branch, so the If always passes
                ' ObjectFromTargetLocal and copies its key onto the new copy. No Create is issued
                ' here.
                SetSpecificEntityProperties(NewTargetObjectToTransfer, If(ObjectFromTargetDB IsNot Nothing, ObjectFromTargetDB, ObjectFromTargetLocal))

            End If
        Else

            ' Update path: the existing target row is reused, and UpdateTargetObject lets the
            ' subclass copy changed fields onto it. The row is then re-marked TRANSFERRED and
            ' saved.
            NewTargetObjectToTransfer = ObjectFromTargetDB
            UpdateTargetObject()
            NewTargetObjectToTransfer.TRANSFERRED = NullableBool.TRUE
            Logger.Instance.Info($"{SourceSyncObjectDTO.GetIdentityInformation()} exists in the target database, it is going to be updated.")
            TargetObjectRepository.Update(NewTargetObjectToTransfer)
            AfterObjectIsUpdated(NewTargetObjectToTransfer)
        End If
    End Sub

    ''' <summary>
    ''' Checks if the object actualy needs to be transfered or is in target database already with the latest data and skip tranfer
    ''' </summary>
    Public Overrides Function CheckIfMustBeTransfered() As Boolean
        Dim lCheckIfModified As Boolean
        ' The change check only runs when both sides exist. If either side is missing, the result
        ' is True and Transfer runs.
        If ObjectFromSourceDB IsNot Nothing AndAlso ObjectFromTargetDB IsNot Nothing Then
            ' Fills NewTargetObjectToTransfer with the existing target row, so code that reads it
            ' later has a target object even when Transfer is skipped.
            If NewTargetObjectToTransfer Is Nothing Then
                NewTargetObjectToTransfer = ObjectFromTargetDB
            End If
            Logger.Instance.Info($"Skipped synchronization of {SourceSyncObjectDTO.GetIdentityInformation()}. No changes were detected.")
            lCheckIfModified = CheckIfModified()
        Else
            lCheckIfModified = True
        End If

        Return lCheckIfModified
    End Function

    Public Overrides Sub CheckTransferability()
        ' A missing source object is fatal: the error is logged and a SynchronizationException
        ' stops the transfer.
        If ObjectFromSourceDB Is Nothing Then
            Logger.Instance.ErrorFormat("{0} not found.", SourceSyncObjectDTO.GetIdentityInformation())
            Throw New SynchronizationException("{0} not found.", SourceSyncObjectDTO.GetIdentityInformation())
        End If
        ' A missing target is allowed because Transfer will create it. An existing target must
        ' carry TRANSFERRED TRUE, otherwise the object is refused.
        If ObjectFromTargetDB IsNot Nothing Then
            If ObjectFromTargetDB.TRANSFERRED <> NullableBool.TRUE Then
                Logger.Instance.ErrorFormat("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation())
                Throw New SynchronizationException("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hook called from the update branch of Transfer before the object is marked and saved. The
    ''' empty default leaves the target row unchanged apart from TRANSFERRED.
    ''' </summary>
    Protected Overridable Sub UpdateTargetObject()

    End Sub

End Class
