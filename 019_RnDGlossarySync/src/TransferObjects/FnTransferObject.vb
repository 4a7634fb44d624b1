' Supplies the entity-specific pieces that a generic, non-versioned transfer base class needs to
' copy a component function record (RndvFn) from a source unit of work to a target one, together
' with its history row (RndvFnHs). The base class calls these overrides. Repositories come from
' the target unit of work, and copies and updates read ObjectFromSourceDB. Translations go through
' the language-entity transferer after a create or an update. Associations, related data and the
' lifecycle check are empty, so a function transfers on its own.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects

Partial Public Class FnTransferObject
	Inherits GenericTransferObjectWithoutVersioning(Of RndvFn, RndvFnHs)

	Protected Overrides Property GetAssociationsInvoked As Boolean

#Region "Constructors"
	Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aLanguageEntityTransferer As ILanguageEntityTransferer)
		MyBase.new(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
		GetAssociationsInvoked = False
	End Sub

	Sub New(aEntity As RndvFn, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aLanguageEntityTransferer As ILanguageEntityTransferer)
		' Builds the sync DTO from the entity's short description, typed as a component function,
		' so an entity can be transferred without a prepared sync request.
		MyBase.New(New SyncObjectDTO With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.ComponentFunction}, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
		GetAssociationsInvoked = False
	End Sub

	Sub New()
		GetAssociationsInvoked = False
	End Sub
#End Region

	Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvFn)
		Get
			Return TargetUnitOfWork.ComponentFunctionRepository
		End Get
	End Property

	Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvFnHs)
		Get
			Return TargetUnitOfWork.ComponentFunctionHistoryRepository
		End Get
	End Property

	Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
		' A component function has no associated transfer objects, and the result is Nothing
		' rather than an empty list.
		Return Nothing
	End Function

	Protected Overrides Sub TransferAssociations()
	End Sub

	Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
		' Only another FnTransferObject is accepted, because any other type makes DirectCast throw
		' InvalidCastException.
		NewTargetObjectToTransfer = DirectCast(aTransferObject, FnTransferObject).NewTargetObjectToTransfer
	End Sub

	Protected Overrides Sub OperationalLifecycleExists()
	End Sub

	Protected Overrides Sub UpdateTargetObject()
		' Only a modified source changes anything. Without a pending object, the existing target
		' row is reused, and only DESCRIPTION and LAST_MODIFIED are overwritten, so fields such as
		' SHORT_DESC keep their target values.
		If CheckIfModified() Then
			If NewTargetObjectToTransfer Is Nothing Then
				NewTargetObjectToTransfer = ObjectFromTargetDB
			End If
			NewTargetObjectToTransfer.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION
			NewTargetObjectToTransfer.LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED
		End If
	End Sub

	Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvFn, aSourceEntity As RndvFn)
		aTargetEntity.FN = aSourceEntity.FN
	End Sub

	Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvFn, aID As Decimal)
		' Used when the key is supplied separately rather than taken from a source entity.
		aTargetEntity.FN = aID
	End Sub

	Protected Overrides Function GetSourceObjectShallowCopy() As RndvFn
		' The new instance carries only the listed scalar columns and no navigation properties.
		Return New RndvFn With {
				.FN = ObjectFromSourceDB.FN,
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
				.LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED
				}
	End Function

	Protected Overrides Sub TransferRelatedData()
	End Sub

	Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvFn, aTargetHistoryEntity As RndvFnHs)
		' Links the history row to the target function through its FN key.
		aTargetHistoryEntity.FN = aTargetEntity.FN
		' The history entry stores the description text of ComponentFunctionTransferred, not the enum value.
		aTargetHistoryEntity.WHAT = What.ComponentFunctionTransferred.GetDescription()
	End Sub

	Protected Overrides Sub AfterObjectIsCreated(aDestinationObject As RndvFn)
		MyBase.AfterObjectIsCreated(aDestinationObject)
		' Runs after the base post-create step, so the language entities attach to the newly
		' created target.
		TransferLanguageEntities(ObjectFromSourceDB, aDestinationObject)
	End Sub

	Protected Overrides Sub AfterObjectIsUpdated(aDestinationObject As RndvFn)
		MyBase.AfterObjectIsUpdated(aDestinationObject)
		' Existing targets have their language entities updated rather than transferred anew.
		UpdateLanguageEntities(ObjectFromSourceDB, aDestinationObject)
	End Sub

End Class

End Namespace
