' Change-tracking objects visible only inside their assembly, with an added SyncChanges call.
Namespace Model
    Namespace BaseTypes
        Friend Interface IHasNestedObjectsWithChangeTracking
            Inherits IHasChangeTracking

            Sub SyncChanges()

        End Interface
    End Namespace
End Namespace
