' Hands out info-card and attribute providers for a caller-supplied database connection, holding
' no state itself.
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.ContextProvider

Public Class SubstitutionContextFactory
    Implements ISubstitutionContextFactory

    ''' <summary>
    ''' Every call builds a new provider, never a shared instance.
    ''' </summary>
    Public Function GetInfoCardProvider(DatabaseContext As RnDConnection) As IInfoCardProvider Implements ISubstitutionContextFactory.GetInfoCardProvider
        Return New InfoCardProvider(DatabaseContext)
    End Function

    ''' <summary>
    ''' The connection goes straight into the new provider.
    ''' </summary>
    Public Function GetAttributesProvider(DatabaseContext As RnDConnection) As IAttributesProvider Implements ISubstitutionContextFactory.GetAttributesProvider
        Return New AttributesProvider(DatabaseContext)
    End Function

End Class
