' Declares a loader querying entities by type name, read-only by default.
Imports RnD.Common

Namespace RALSATO
    Public Interface IEntityLoader
        Function GetEntities(ByVal aType As String, Optional ByVal aReadOnly As Boolean = True) As IQueryable(Of IEntity)
    End Interface
End Namespace
