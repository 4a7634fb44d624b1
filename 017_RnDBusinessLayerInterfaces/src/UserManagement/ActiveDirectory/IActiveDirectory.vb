' Declares directory lookups: the domain names of the current forest, the users of a domain
' filtered and paged by skip and take, one user's details by domain and account name, and the
' users of the local machine.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace UserManagement.ActiveDirectory
    Public Interface IActiveDirectory
        Function GetAllDomainsFromCurrentForest() As IQueryable(Of String)
        Function GetAllUsersFromDomain(ByVal aDomainName As String, aFilter As String, aSkip As Integer, aTake As Integer) As IQueryable(Of ContactFullDTO)
        Function GetActiveDirectoryUserDetails(ByVal aDomainName As String, ByVal aAccountName As String) As ContactFullDTO
        Function GetAllUsersFromLocalMachine() As IQueryable(Of ContactFullDTO)
    End Interface
End Namespace
