' Adds the DataLayerSyncronizationEnabled flag to InfoField; it starts as True and the constructor
' may overwrite it with the parent's value.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Customizations.Interfaces
Imports RnD.Model.BaseTypes

Namespace Model

    Partial Friend Class InfoField(Of TInfoFieldEntityType As {Class, IEntity, IInfoFieldEntity, IHasLanguageEntity})
        Implements IHasNestedObjectsWithChangeTracking

        Public Property DataLayerSyncronizationEnabled As Boolean = True Implements IHasNestedObjectsWithChangeTracking.DataLayerSyncronizationEnabled
    End Class

End Namespace
