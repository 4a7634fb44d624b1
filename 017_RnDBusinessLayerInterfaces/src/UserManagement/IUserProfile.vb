' Declares user-profile operations. They list profiles with or without OData options, load full or
' header DTOs by id and optional version, filter with paging, create, submit from new and old
' DTOs, and list the users of a profile version.
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Namespace UserManagement
    Public Interface IUserProfile
        Function GetAllUserProfiles(aOqo As ODataQueryOptions(Of UserProfileHeaderDTO)) As IQueryable(Of UserProfileHeaderDTO)
        Function GetAllUserProfiles() As IQueryable(Of UserProfileHeaderDTO)
        Function GetFull(ByVal aID As Decimal, aVersion As Decimal?) As UserProfileFullDTO
        Function GetHeader(ByVal aID As Decimal, aVersion As Decimal?) As UserProfileFullDTO
        ''' <summary>
        ''' Returns UserProfileHeaderDTO items, filtered and paged by skip and take.
        ''' </summary>
        Function GetFilteredUsers(ByVal aFilter As String, aSkip As Integer, aTake As Integer) As IQueryable(Of UserProfileHeaderDTO)
        Function CreateUserProfile() As UserProfileFullDTO
        Sub SubmitUserProfile(ByVal aNewUserProfile As UserProfileFullDTO, aOldUserProfile As UserProfileFullDTO)
        Function GetUsers(aId As Decimal, aVersion As Decimal) As IQueryable(Of UserFullDTO)
    End Interface
End Namespace
