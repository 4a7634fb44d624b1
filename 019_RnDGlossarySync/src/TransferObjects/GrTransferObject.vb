' Copies component group records (RndvGr) from a source unit of work to a target one and writes
' history rows (RndvGrHs), with the shared transfer flow in the generic base class. This class
' fills in the type-specific hooks: which target repositories to use, how the key GR is set, a
' field-by-field copy of the source row, what an update changes, and how a history row is filled.
' Component groups have no associations or related data, so those hooks do nothing. After the base
' creates or updates the target row, the group's language entities are copied or updated from the
' source object.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
Public Class GrTransferObject
    Inherits GenericTransferObjectWithoutVersioning(Of RndvGr, RndvGrHs)

#Region "Constructors"

    Sub New(aSourceSyncObjectDTO As SyncObjectDTO,
            aSourceUoW As IUnitOfWork,
            aTargetUoW As IUnitOfWork,
            aSyncCommon As ISyncCommon,
            aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
    End Sub

    Sub New(aEntity As RndvGr,
            aSourceUoW As IUnitOfWork,
            aTargetUoW As IUnitOfWork,
            aSyncCommon As ISyncCommon,
            aLanguageEntityTransferer As ILanguageEntityTransferer)
        ' Builds an identifying SyncObjectDTO from the entity's SHORT_DESC with the ComponentGroup
        ' type, so entity-based construction takes the same base path as DTO-based construction.
        MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.ComponentGroup}, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
    End Sub

    Sub New()
    End Sub

#End Region

#Region "Properties"

    Protected Overrides Property GetAssociationsInvoked As Boolean = False

    Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvGr)
        Get
            Return TargetUnitOfWork.ComponentGroupRepository
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvGrHs)
        Get
            Return TargetUnitOfWork.ComponentGroupHistoryRepository
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns Nothing rather than an empty list, because component groups bring no associated
    ''' transfer objects.
    ''' </summary>
    Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
        Return Nothing
    End Function
    Protected Overrides Sub TransferAssociations()
    End Sub

    Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
        ' The cast throws if the argument is not a GrTransferObject; only the other instance's
        ' pending target object is taken over.
        NewTargetObjectToTransfer = CType(aTransferObject, GrTransferObject).NewTargetObjectToTransfer
    End Sub

    Protected Overrides Sub OperationalLifecycleExists()
    End Sub

    ''' <summary>
    ''' Only DESCRIPTION and LAST_MODIFIED change on update. If no pending target object exists yet,
    ''' the row read from the target database is edited in place. When CheckIfModified returns
    ''' False, nothing is touched.
    ''' </summary>
    Protected Overrides Sub UpdateTargetObject()
        If CheckIfModified() Then
            If NewTargetObjectToTransfer Is Nothing Then NewTargetObjectToTransfer = ObjectFromTargetDB
            NewTargetObjectToTransfer.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION
            NewTargetObjectToTransfer.LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED
        End If
    End Sub

    ''' <summary>
    ''' Copies the primary key GR from the source entity, keeping the same ID in both databases.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvGr, aSourceEntity As RndvGr)
        aTargetEntity.GR = aSourceEntity.GR
    End Sub

    ''' <summary>
    ''' Overload that sets GR from an explicitly supplied ID instead of a source entity.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvGr, aID As Decimal)
        aTargetEntity.GR = aID
    End Sub

    ''' <summary>
    ''' Builds a new RndvGr from every listed column, so later edits to the copy leave the object
    ''' read from the source database unchanged.
    ''' </summary>
    Protected Overrides Function GetSourceObjectShallowCopy() As RndvGr

        Return New RndvGr With {.GR = ObjectFromSourceDB.GR,
                                .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
                                .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
                                .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
                                .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
                                .LOG_HS = ObjectFromSourceDB.LOG_HS,
                                .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
                                .ACTIVE = ObjectFromSourceDB.ACTIVE,
                                .LC = ObjectFromSourceDB.LC,
                                .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
                                .SS = ObjectFromSourceDB.SS,
                                .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED,
                                .LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED}
    End Function

    Protected Overrides Sub TransferRelatedData()
    End Sub

    Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvGr, aTargetHistoryEntity As RndvGrHs)
        ' The history row is linked to the group by GR and labelled with the
        ' ComponentGroupTransferred description.
        aTargetHistoryEntity.GR = aTargetEntity.GR
        aTargetHistoryEntity.WHAT = What.ComponentGroupTransferred.GetDescription()
    End Sub

    Protected Overrides Sub AfterObjectIsCreated(aDestinationObject As RndvGr)
        ' The base hook runs first; the language entities are then copied from the source object
        ' to the new target object.
        MyBase.AfterObjectIsCreated(aDestinationObject)
        TransferLanguageEntities(ObjectFromSourceDB, aDestinationObject)
    End Sub

    Protected Overrides Sub AfterObjectIsUpdated(aDestinationObject As RndvGr)
        ' The base hook runs first, then the existing language entities of the target object are
        ' updated from the source.
        MyBase.AfterObjectIsUpdated(aDestinationObject)
        UpdateLanguageEntities(ObjectFromSourceDB, aDestinationObject)
    End Sub

#End Region

End Class

End Namespace
