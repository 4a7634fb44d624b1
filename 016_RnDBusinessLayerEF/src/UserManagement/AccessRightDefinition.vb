' Builds one flat list of assignable access rights from the active user profiles and active users
' in the session's database context. Each row describes either a profile or a user, and the other
' id is left at zero.
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports System.Data.Entity

Namespace UserManagement
    Friend Class AccessRightDefinition
        Inherits BusinessObject
        Implements IAccessRightDefinition

#Region " Construction "
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
#End Region

        Public Function GetAssignableAccessRights() As List(Of AccessRightDTO) Implements IAccessRightDefinition.GetAssignableAccessRights
            Dim profiles As List(Of AccessRightDTO) = New List(Of AccessRightDTO)()
            Dim users As List(Of AccessRightDTO) = New List(Of AccessRightDTO)()

            Dim auth As Authorized = New Authorized(Session)

            ' Profile rows set UserId to 0, so callers can tell them apart from user rows.
            profiles = Session.Context.RndvUp.Where(Function(up) up.ACTIVE = NullableBool.True).ToList() _
                .Select(Function(up) New AccessRightDTO() With {
                            .UserId = 0,
                            .UserProfileId = up.UP,
                            .UserProfileDescription = up.DESCRIPTION
                            }).OrderBy(Function(x) x.UserProfileDescription).ToList()

            ' These accounts are left out by exact username match, even when active.
            Dim invalidUserNames As String() = {"LimsAdministrator", "RnDAdmin", "EventManager"}
            ' ToList loads the filtered users into memory before Select, because GetUserFullName
            ' cannot be translated into a database query. Users without a contact get a null name
            ' and sort first.
            users = Session.Context.RndvUs.Where(Function(us) us.ACTIVE = NullableBool.True AndAlso Not invalidUserNames.Contains(us.USERNAME)).ToList() _
                .Select(Function(us) New AccessRightDTO() With {
                            .UserProfileId = 0,
                            .UserId = us.US,
                            .UserName = us.USERNAME,
                            .UserFullName = If(us.RndvContact Is Nothing, Nothing, ContactHeaderDTO.GetUserFullName(us.RndvContact.FIRST_NAME, us.RndvContact.MIDDLE_NAME, us.RndvContact.LAST_NAME)),
                            .UserEmail = If(us.RndvContact Is Nothing, Nothing, us.RndvContact.PRIMARY_EMAIL)
                            }).OrderBy(Function(x) x.UserFullName).ToList()

            ' Profiles come first, ordered by description, then users, ordered by full name. The
            ' combined list is not sorted as a whole.
            Return profiles.Concat(users).ToList()
        End Function

    End Class
End Namespace
