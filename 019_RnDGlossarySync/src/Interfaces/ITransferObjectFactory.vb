' Builds the ITransferObject for one SyncObjectDTO, giving it both units of work and the shared
' sync, status modifier and language entity services.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.Repo.Interfaces

Namespace Interfaces
Public Interface ITransferObjectFactory

    Function GetObject(ByVal aSyncObjectDTO As SyncObjectDTO, ByVal aSourceUoW As IUnitOfWork,
       ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer) As ITransferObject

End Interface
End Namespace
