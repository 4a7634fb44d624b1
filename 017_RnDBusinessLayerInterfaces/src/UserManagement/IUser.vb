' Declares the current user's identity, preferences, functional access rights and settings as
' read-only properties, with a settable electronic-signature user id. It also declares
' user-management queries and submission. The domain and local-machine lookups match the
' IActiveDirectory signatures, except that GetAllUsersLocalMachine has a different name.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace UserManagement
    Public Interface IUser
        ReadOnly Property Username() As String
        ReadOnly Property UserId() As Decimal
        ReadOnly Property Description() As String
        ReadOnly Property IsExternal() As NullableBool

        ReadOnly Property Preferences() As IUserPreferences
        ReadOnly Property DatabaseUser() As String
        ReadOnly Property FAR() As IUserFAR
        ReadOnly Property Settings() As Dictionary(Of String, String)
        ReadOnly Property FullUserName() As String
        Property ElectronicSignatureUserID As Decimal?

        ''' <summary>
        ''' Without an argument, the profiles come back as a List; the overload that takes a user id
        ''' returns a queryable.
        ''' </summary>
        Function GetUserProfiles() As List(Of UserProfileHeaderDTO)
        Function GetUserProfilesAndUsers() As UserProfilesAndUsersInfo
        Function GetSelectedWorkspace() As Decimal?
        Function GetUserProfiles(ByVal aUserId As Decimal) As IQueryable(Of UserProfileHeaderDTO)

        Function GetUsers() As IQueryable(Of UserHeaderDTO)
        ''' <summary>
        ''' This overload, keyed by profile id and version, returns full DTOs as an IEnumerable
        ''' rather than headers.
        ''' </summary>
        Function GetUsers(aUserProfile As Decimal, aUserProfileVersion As Decimal) As IEnumerable(Of UserFullDTO)
        Function GetUsersWithContactInformation() As IQueryable(Of UserFullDTO)
        Function GetAllDomainsFromCurrentForest() As IQueryable(Of String)
        Function GetAllUsersFromDomain(ByVal aDomainName As String, aFilter As String, aSkip As Integer, aTake As Integer) As IQueryable(Of ContactFullDTO)
        Function GetActiveDirectoryUserDetails(ByVal aDomainName As String, ByVal aAccountName As String) As ContactFullDTO
        Function GetAllUsersLocalMachine() As IQueryable(Of ContactFullDTO)
        Function CreateNewUser() As UserFullDTO
        Function GetFull(ByVal id As Decimal) As UserFullDTO
        Function GetHeader(ByVal id As Decimal) As UserFullDTO
        ''' <summary>
        ''' Takes the new and old DTO together, like the other submit and update members here.
        ''' </summary>
        Sub SubmitUser(ByVal aNewUser As UserFullDTO, ByVal aOldUser As UserFullDTO)

    End Interface
End Namespace
