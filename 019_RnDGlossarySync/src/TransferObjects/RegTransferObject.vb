' Synchronizes regulation records from a source unit of work into a target one, using the same
' generic transfer base without versioning. A record is identified by a SyncObjectDTO whose
' ShortDescription is the regulation's SHORT_DESC. The overrides give the base the REG key
' handling, the regulation repositories, the fields refreshed on update, and a detached copy of
' the source row. Regulations also carry language entities: these are copied after a target row is
' created and refreshed after one is updated.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects

    Public Class RegTransferObject
        Inherits GenericTransferObjectWithoutVersioning(Of RndvReg, RndvRegHs)
        Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
        End Sub
        ''' <summary>
        ''' The SHORT_DESC of the given entity becomes the identifying ShortDescription, with
        ''' ObjectType.Regulation as the type.
        ''' </summary>
        Public Sub New(aEntity As RndvReg, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.Regulation}, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Copies the REG key from source to target. The overload below sets it from a
        ''' caller-supplied ID instead.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvReg, aSourceEntity As RndvReg)
            aTargetEntity.REG = aSourceEntity.REG
        End Sub
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvReg, aID As Decimal)
            aTargetEntity.REG = aID
        End Sub

        ''' <summary>
        ''' Ties the history row to the target's REG key and records the regulation-transferred
        ''' description as the action.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvReg, aTargetHistoryEntity As RndvRegHs)
            aTargetHistoryEntity.REG = aTargetEntity.REG
            aTargetHistoryEntity.WHAT = What.RegulationTransferred.GetDescription
        End Sub
        ''' <summary>
        ''' Takes over another instance's pending target. DirectCast requires a RegTransferObject,
        ''' and any other type raises an InvalidCastException.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            NewTargetObjectToTransfer = DirectCast(aTransferObject, RegTransferObject).NewTargetObjectToTransfer
        End Sub
        ''' <summary>
        ''' Runs only when CheckIfModified finds a change. The edit goes to the pending new target,
        ''' or to the loaded target row if there is none, and covers just DESCRIPTION and
        ''' LAST_MODIFIED, so SHORT_DESC and the flags keep their target values.
        ''' </summary>
        Protected Overrides Sub UpdateTargetObject()
            If CheckIfModified() Then
                If NewTargetObjectToTransfer Is Nothing Then NewTargetObjectToTransfer = ObjectFromTargetDB
                NewTargetObjectToTransfer.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION
                NewTargetObjectToTransfer.LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED
            End If
        End Sub

        ''' <summary>
        ''' Created as an empty list for each instance.
        ''' </summary>
        Protected Overridable Property ReferencedData As New List(Of ITransferObject)
        Protected Overrides ReadOnly Property TargetObjectRepository As RnD.Model.Repo.Interfaces.IRepository(Of RndvReg)
            Get
                Return TargetUnitOfWork.RegulationRepository
            End Get
        End Property
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As RnD.Model.Repo.Interfaces.IRepository(Of RndvRegHs)
            Get
                Return TargetUnitOfWork.RegulationHistoryRepository
            End Get
        End Property
        ''' <summary>
        ''' Returns a detached RndvReg with the source row's scalar values, so later changes to the
        ''' copy leave the source entity untouched.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvReg
            Return New RndvReg() With {.REG = ObjectFromSourceDB.REG, .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC, .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION, .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM, .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL, .LOG_HS = ObjectFromSourceDB.LOG_HS, .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY, .ACTIVE = ObjectFromSourceDB.ACTIVE, .LC = ObjectFromSourceDB.LC, .LC_VERSION = ObjectFromSourceDB.LC_VERSION, .SS = ObjectFromSourceDB.SS, .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED, .LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED}
        End Function
#Region "Child-Objects"
        ''' <summary>
        ''' Returns Nothing rather than an empty list, since regulations have no child transfer
        ''' objects.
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
        ''' The base handler runs first, then the source regulation's language entities are
        ''' transferred to the newly created target row.
        ''' </summary>
        Protected Overrides Sub AfterObjectIsCreated(aDestinationObject As RndvReg)
            MyBase.AfterObjectIsCreated(aDestinationObject)
            TransferLanguageEntities(ObjectFromSourceDB, aDestinationObject)
        End Sub
        ''' <summary>
        ''' Follows the same order on update: base handling first, then the target's language
        ''' entities are updated from the source row.
        ''' </summary>
        Protected Overrides Sub AfterObjectIsUpdated(aDestinationObject As RndvReg)
            MyBase.AfterObjectIsUpdated(aDestinationObject)
            UpdateLanguageEntities(ObjectFromSourceDB, aDestinationObject)
        End Sub
#End Region
        Protected Overrides Property GetAssociationsInvoked As Boolean = False
    End Class
End Namespace
