Imports RnD.Common.SubstitutionSyntax
Imports RnD.Model.EF

Namespace SubstitutionFunctions
    ''' <summary>
    ''' The substitution functions that read the database, through the context given at
    ''' construction.
    ''' </summary>
    Friend Class UtilitiesWithDbAccess
        Implements ISubstitutable

        Private ReadOnly mDatabaseContext As RnDConnection

        Public Sub New(aDatabaseContext As RnDConnection)
            mDatabaseContext = aDatabaseContext
        End Sub
    End Class
End Namespace
