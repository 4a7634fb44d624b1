Imports RnD.Common.Interfaces

Namespace Interfaces
''' <summary>
''' SynTransferObject calls TransferLanguageEntities after a target object is created, and
''' UpdateLanguageEntities after one is updated. Both take the source parent and the target parent.
''' </summary>
Public Interface ILanguageEntityTransferer

    ''' <summary>
    ''' Create language entities of parent which come from template. They are created with all references set to nothing, including foreign keys, but the primary keys are also transfered.
    ''' </summary>
    ''' <param name="aSourceParent">parent source object</param>
    ''' <param name="aDestinationParent">parent target object</param>
    Sub TransferLanguageEntities(ByVal aSourceParent As IHasLanguageEntity, ByVal aDestinationParent As IHasLanguageEntity)

    ''' <summary>
    ''' Update target language entities with primary keys with data from related source language entities.
    ''' </summary>
    ''' <param name="aSourceParent">parent source object</param>
    ''' <param name="aDestinationParent">parent target object</param>
    Sub UpdateLanguageEntities(ByVal aSourceParent As IHasLanguageEntity, ByVal aDestinationParent As IHasLanguageEntity)

    ''' <summary>
    ''' Delete language entities
    ''' </summary>
    ''' <param name="aDestinationParent">parent target object</param>
    Sub DeleteLanguageEntities(ByVal aDestinationParent As IHasLanguageEntity)

End Interface
End Namespace
