' Creates the info card and attribute providers, each from a given RnDConnection database context.
Imports RnD.Model.EF

Namespace ContextProvider
    Public Interface ISubstitutionContextFactory
        Function GetInfoCardProvider(DatabaseContext As RnDConnection) As IInfoCardProvider
        Function GetAttributesProvider(DatabaseContext As RnDConnection) As IAttributesProvider
    End Interface
End Namespace
