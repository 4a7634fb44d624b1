' Synchronizes location type records from a source unit of work into a target one, on top of a
' generic transfer base without versioning. Each instance identifies its record through a
' SyncObjectDTO, which is either passed in or built from a source entity's upper-cased GUID. The
' overrides give the base what is specific to location types: an extra description-uniqueness
' check, key copying into target and history rows, the target repositories, and the fields
' refreshed on update. Location types carry no child objects, associations or related data.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects

    Public Class LoTypeTransferObject
        Inherits GenericTransferObjectWithoutVersioning(Of RndvLoType, RndvLoTypeHs)
        Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
        End Sub
        ''' <summary>
        ''' Builds the identifying DTO from the entity itself. Upper-casing the GUID means two GUIDs
        ''' that differ only in letter case give the same ShortDescription.
        ''' </summary>
        Public Sub New(aEntity As RndvLoType, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.GUID.ToUpper(), .Type = ObjectType.LocationType}, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Runs the base checks first, then refuses the transfer if the target already holds a
        ''' location type with a different GUID under the same DESCRIPTION, because copying would
        ''' leave two target rows with one description. The error is logged before the exception is
        ''' thrown.
        ''' </summary>
        Public Overrides Sub CheckTransferability()
            MyBase.CheckTransferability()
            Dim trgObj = TargetUnitOfWork.LocationTypeRepository.Read.FirstOrDefault(Function(x) x.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION AndAlso x.GUID <> ObjectFromSourceDB.GUID)
            If trgObj IsNot Nothing Then
                Logger.Instance.ErrorFormat("{0} is not transferable because an object with the same description '{1}' exists in target database.", SourceSyncObjectDTO.GetIdentityInformation, ObjectFromSourceDB.DESCRIPTION)
                Throw New Exceptions.SynchronizationException("{0} is not transferable because an object with the same description '{1}' exists in target database.", SourceSyncObjectDTO.GetIdentityInformation, ObjectFromSourceDB.DESCRIPTION)
            End If
        End Sub
        ''' <summary>
        ''' Copies the LO_TYPE key from the source row. The overload below sets the key from an ID
        ''' supplied by the caller instead.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvLoType, aSourceEntity As RndvLoType)
            aTargetEntity.LO_TYPE = aSourceEntity.LO_TYPE
        End Sub
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvLoType, aID As Decimal)
            aTargetEntity.LO_TYPE = aID
        End Sub

        ''' <summary>
        ''' Links the history row to the target row's key and labels the entry with the
        ''' location-type-transferred description.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvLoType, aTargetHistoryEntity As RndvLoTypeHs)
            aTargetHistoryEntity.LO_TYPE = aTargetEntity.LO_TYPE
            aTargetHistoryEntity.WHAT = What.LocationTypeTransferred.GetDescription
        End Sub
        ''' <summary>
        ''' Takes over the pending target object of another instance. The argument must be a
        ''' LoTypeTransferObject, or DirectCast throws an InvalidCastException.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            NewTargetObjectToTransfer = DirectCast(aTransferObject, LoTypeTransferObject).NewTargetObjectToTransfer
        End Sub
        ''' <summary>
        ''' Does nothing unless CheckIfModified reports a change. It then edits the pending new
        ''' target, or the loaded target row if there is none, and refreshes only DESCRIPTION and
        ''' LAST_MODIFIED, so flags, validity dates and GUID keep their target values.
        ''' </summary>
        Protected Overrides Sub UpdateTargetObject()
            If CheckIfModified() Then
                If NewTargetObjectToTransfer Is Nothing Then NewTargetObjectToTransfer = ObjectFromTargetDB
                NewTargetObjectToTransfer.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION
                NewTargetObjectToTransfer.LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED
            End If
        End Sub
        Protected Overrides ReadOnly Property TargetObjectRepository As RnD.Model.Repo.Interfaces.IRepository(Of RndvLoType)
            Get
                Return TargetUnitOfWork.LocationTypeRepository
            End Get
        End Property
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As RnD.Model.Repo.Interfaces.IRepository(Of RndvLoTypeHs)
            Get
                Return TargetUnitOfWork.LocationTypeHistoryRepository
            End Get
        End Property
        ''' <summary>
        ''' Returns a detached RndvLoType holding the source row's scalar values, GUID included, so
        ''' the copy can be changed without touching the entity read from the source.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvLoType
            Return New RndvLoType() With {.LO_TYPE = ObjectFromSourceDB.LO_TYPE, .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION, .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM, .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL, .LOG_HS = ObjectFromSourceDB.LOG_HS, .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY, .ACTIVE = ObjectFromSourceDB.ACTIVE, .LC = ObjectFromSourceDB.LC, .LC_VERSION = ObjectFromSourceDB.LC_VERSION, .SS = ObjectFromSourceDB.SS, .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED, .GUID = ObjectFromSourceDB.GUID, .LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED}
        End Function
#Region "Child-Objects"
        ''' <summary>
        ''' Returns Nothing rather than an empty list, as location types have no child transfer
        ''' objects.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of Interfaces.ITransferObject)
            Return Nothing
        End Function
        Protected Overrides Sub OperationalLifecycleExists()

        End Sub
#End Region
#Region "Data"

        ''' <summary>
        ''' Left empty, because location types carry no associations or related data to move.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()
        End Sub
        Protected Overrides Sub TransferRelatedData()
        End Sub
#End Region
        Protected Overrides Property GetAssociationsInvoked As Boolean = False
    End Class
End Namespace
