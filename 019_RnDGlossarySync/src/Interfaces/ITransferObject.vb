Imports RnD.Model.EF

Namespace Interfaces
Public Interface ITransferObject

    ''' <summary>
    ''' The source database's description of the object to transfer.
    ''' </summary>
    ReadOnly Property SourceSyncObjectDTO As BusinessLayer.Interfaces.Model.SyncObjectDTO

    ''' <summary>
    ''' Checks if transfer object represents an object already in target database.
    ''' </summary>
    ''' <returns>true or false</returns>
    Function CheckIfMustBeTransfered() As Boolean

    ''' <summary>
    ''' Checks transferability of object and its referenced data.
    ''' Throws exception if object can not be transfered to target environment.
    ''' </summary>
    Sub CheckTransferability()

    ''' <summary>
    ''' The synonym implementation of this method does nothing.
    ''' </summary>
    Sub OperationalLifecycleExists()

    ''' <summary>
    ''' Transfers object data and related data
    ''' </summary>
    ''' <param name="aSyncExecutor">User who executed synchronization</param>
    Sub Transfer(
        ByVal aSyncExecutor As RndvUs,
        ByVal aSourceDBName As String,
        ByVal aTargetDBName As String)


    ''' <summary>
    ''' Marks the object that is being replaced in the target database as inactive.
    ''' </summary>
    Sub DeactivateOldObjectInTargetDatabase()

    ''' <summary>
    ''' Returns the transfer objects this object depends on.
    ''' </summary>
    Function GetReferencedData() As List(Of ITransferObject)

    ''' <summary>
    ''' Returns the transfer objects associated with this object (its attributes, layouts, ...).
    ''' </summary>
    Function GetAssociatedTransferObjects() As List(Of ITransferObject)

    ''' <summary>
    ''' Takes over the target object of an equal transfer object that has already been transferred.
    ''' </summary>
    Sub SetNewTargetObjectToTransfer(ByVal aTransferObject As Object)

    ''' <summary>
    ''' Writes the association rows (attributes, info profiles, ...) once the associated objects are transferred.
    ''' </summary>
    Sub TransferAssociations()

    Sub TransferRelatedData()

End Interface
End Namespace
