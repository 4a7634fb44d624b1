' Synchronizes status records into a target unit of work, on top of a generic transfer base
' without life cycle. Beyond the key and history handling shared with the other transfer objects,
' it applies its own checks before transfer, matching target statuses both by NAME and by SS_DESC.
' On update it copies a wider set of display and state fields, and it carries language entities
' along after both create and update. The identifying SyncObjectDTO uses SS_DESC as
' ShortDescription, with ObjectType.Status as the type.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects

    Public Class SsTransferObject
        Inherits GenericTransferObjectWithoutLifeCycle(Of RndvSs, RndvSsHs)
        Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
        End Sub
        ''' <summary>
        ''' Wraps a source entity, using its SS_DESC as the ShortDescription.
        ''' </summary>
        Public Sub New(aEntity As RndvSs, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SS_DESC, .Type = ObjectType.Status}, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Replaces the base checks entirely, since there is no MyBase call. A missing source row
        ''' fails first. The remaining rules depend on whether a matching target row was loaded and
        ''' whether any target status already uses the source NAME.
        ''' </summary>
        Public Overrides Sub CheckTransferability()
            If ObjectFromSourceDB Is Nothing Then
                Logger.Instance.ErrorFormat("{0} not found.", SourceSyncObjectDTO.GetIdentityInformation)
                Throw New Exceptions.SynchronizationException("{0} not found.", SourceSyncObjectDTO.GetIdentityInformation)
            End If
            ' Looks up, through StatusesRepository, the first target status whose NAME equals the
            ' source NAME, or Nothing if there is none.
            Dim trgObjWithSameName = TargetUnitOfWork.StatusesRepository.Read.Where(Function(x) x.NAME = ObjectFromSourceDB.NAME).FirstOrDefault
            'Targetdb has this object
            If ObjectFromTargetDB IsNot Nothing Then
                ' A matching target row that was not itself created by a transfer is never
                ' overwritten.
                If ObjectFromTargetDB.TRANSFERRED <> NullableBool.True Then
                    Logger.Instance.ErrorFormat("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation)
                    Throw New Exceptions.SynchronizationException("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation)
                Else
                    ' For a transferred target, the same-named status must have the same SS_DESC
                    ' as the matched target. For example, a target SS_DESC of "S1" and a
                    ' same-named status with SS_DESC "S2" fails, and this path throws without
                    ' writing a log entry.
                    If trgObjWithSameName IsNot Nothing Then
                        If trgObjWithSameName.SS_DESC <> ObjectFromTargetDB.SS_DESC Then
                            Throw New Exceptions.SynchronizationException("{0} not found.", SourceSyncObjectDTO.GetIdentityInformation)
                        End If
                    Else
                        ' A transferred target with no status sharing the source NAME is also
                        ' rejected. A transferred target therefore passes only if the source NAME
                        ' is found on a status with the same SS_DESC.
                        Logger.Instance.ErrorFormat("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation)
                        Throw New Exceptions.SynchronizationException("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation)
                    End If
                End If
            Else
                ' When no matching target row exists, a status already carrying the source NAME
                ' blocks the transfer, because creating the row would duplicate the name. With
                ' neither present, the check passes.
                If trgObjWithSameName IsNot Nothing Then
                    Logger.Instance.ErrorFormat("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation)
                    Throw New Exceptions.SynchronizationException("{0} is not transferable because target object is not a transferred object.", SourceSyncObjectDTO.GetIdentityInformation)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Copies the SS key from the source row. The overload below sets it from a caller-supplied
        ''' ID instead.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvSs, aSourceEntity As RndvSs)
            aTargetEntity.SS = aSourceEntity.SS
        End Sub
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvSs, aID As Decimal)
            aTargetEntity.SS = aID
        End Sub
        ''' <summary>
        ''' Gives the history row the target's SS key and the status-transferred description.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvSs, aTargetHistoryEntity As RndvSsHs)
            aTargetHistoryEntity.SS = aTargetEntity.SS
            aTargetHistoryEntity.WHAT = What.StatusTransferred.GetDescription
        End Sub
        ''' <summary>
        ''' The argument must be an SsTransferObject, or DirectCast throws an InvalidCastException.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            NewTargetObjectToTransfer = DirectCast(aTransferObject, SsTransferObject).NewTargetObjectToTransfer
        End Sub
        ''' <summary>
        ''' Acts only when CheckIfModified reports a change, writing to the pending new target or,
        ''' if there is none, to the target row. Besides DESCRIPTION and LAST_MODIFIED it refreshes
        ''' the state flags, color, styles and class. NAME, SS_DESC, SHORTCUT, LOG_HS and
        ''' ALLOW_MODIFY keep their target values.
        ''' </summary>
        Protected Overrides Sub UpdateTargetObject()
            If CheckIfModified() Then
                If NewTargetObjectToTransfer Is Nothing Then NewTargetObjectToTransfer = ObjectFromTargetDB
                NewTargetObjectToTransfer.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION
                NewTargetObjectToTransfer.LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED
                NewTargetObjectToTransfer.ACTIVE = ObjectFromSourceDB.ACTIVE
                NewTargetObjectToTransfer.APPROVED = ObjectFromSourceDB.APPROVED
                NewTargetObjectToTransfer.COLOR = ObjectFromSourceDB.COLOR
                NewTargetObjectToTransfer.HISTORIC = ObjectFromSourceDB.HISTORIC
                NewTargetObjectToTransfer.REJECTED = ObjectFromSourceDB.REJECTED
                NewTargetObjectToTransfer.SS_STYLE1 = ObjectFromSourceDB.SS_STYLE1
                NewTargetObjectToTransfer.SS_STYLE2 = ObjectFromSourceDB.SS_STYLE2
                NewTargetObjectToTransfer.SS_CLASS = ObjectFromSourceDB.SS_CLASS
            End If
        End Sub
        Protected Overrides ReadOnly Property TargetObjectRepository As RnD.Model.Repo.Interfaces.IRepository(Of RndvSs)
            Get
                Return TargetUnitOfWork.StatusRepository
            End Get
        End Property
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As RnD.Model.Repo.Interfaces.IRepository(Of RndvSsHs)
            Get
                Return TargetUnitOfWork.StatusHistoryRepository
            End Get
        End Property
        ''' <summary>
        ''' Returns a detached RndvSs with the source row's scalar fields, so edits to the copy
        ''' never reach the source entity.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvSs
            Return New RndvSs() With {.SS = ObjectFromSourceDB.SS, .NAME = ObjectFromSourceDB.NAME, .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION, .SS_DESC = ObjectFromSourceDB.SS_DESC, .COLOR = ObjectFromSourceDB.COLOR, .SHORTCUT = ObjectFromSourceDB.SHORTCUT, .SS_CLASS = ObjectFromSourceDB.SS_CLASS, .SS_STYLE1 = ObjectFromSourceDB.SS_STYLE1, .SS_STYLE2 = ObjectFromSourceDB.SS_STYLE2, .APPROVED = ObjectFromSourceDB.APPROVED, .REJECTED = ObjectFromSourceDB.REJECTED, .HISTORIC = ObjectFromSourceDB.HISTORIC, .LOG_HS = ObjectFromSourceDB.LOG_HS, .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY, .ACTIVE = ObjectFromSourceDB.ACTIVE, .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED, .LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED}
        End Function
#Region "Child-Objects"
        ''' <summary>
        ''' Returns Nothing rather than an empty list, as statuses have no child transfer objects.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of Interfaces.ITransferObject)
            Return Nothing
        End Function
        Protected Overrides Sub OperationalLifecycleExists()

        End Sub
#End Region
#Region "Data"
        Protected Overrides Sub TransferAssociations()
        End Sub
        Protected Overrides Sub TransferRelatedData()
        End Sub
        ''' <summary>
        ''' The base handling runs first, then the source status's language entities are transferred
        ''' to the newly created target row.
        ''' </summary>
        Protected Overrides Sub AfterObjectIsCreated(aDestinationObject As RndvSs)
            MyBase.AfterObjectIsCreated(aDestinationObject)
            TransferLanguageEntities(ObjectFromSourceDB, aDestinationObject)
        End Sub
        ''' <summary>
        ''' Follows the same order on update, with the target's language entities refreshed from the
        ''' source.
        ''' </summary>
        Protected Overrides Sub AfterObjectIsUpdated(aDestinationObject As RndvSs)
            MyBase.AfterObjectIsUpdated(aDestinationObject)
            UpdateLanguageEntities(ObjectFromSourceDB, aDestinationObject)
        End Sub
#End Region
        Protected Overrides Property GetAssociationsInvoked As Boolean = False
    End Class
End Namespace
