' Filters render themselves as query text, asking an alias provider for each entity set's alias;
' both interfaces are internal to the assembly.
Namespace DataReader.EntityQueryFilters

Friend Interface IEntityQueryFilter
    Function BuildString(ByVal aEntitySetAliasProvider As IEntitySetAliasProvider) As String
End Interface

Friend Interface IEntitySetAliasProvider
    Function GetEntitySetAlias(ByVal aEntitySetName As String) As String
End Interface

End Namespace
