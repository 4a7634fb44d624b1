Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Common

    Partial Public Class CustomMapper

        ''' <summary>
        ''' The access right DTO of an access right row: a row with a user (US not zero) is a user
        ''' right and carries the user's name, full name and e-mail; otherwise it is the profile's
        ''' right and carries the profile's description. Nothing when that user or profile is not
        ''' found.
        ''' </summary>
        Public Shared Function MapEntityToDto(aEntity As IAccessRightEntity, aAuthenticationInfo As AccessRight.AuthenticationInfo) As AccessRightDTO
            Dim lResult As New AccessRightDTO With {.UserProfileId = aEntity.UP, .UserId = aEntity.US, .AccessType = aEntity.AccessRight.GetDescription()}
            If aEntity.US <> 0 Then
                Dim lUser As RndvUs = aAuthenticationInfo.TryGetUser(aEntity.US)
                If lUser Is Nothing Then
                    Return Nothing
                End If
                lResult.UserName = lUser.USERNAME
                If lUser.RndvContact IsNot Nothing Then
                    lResult.UserFullName = ContactHeaderDTO.GetUserFullName(lUser.RndvContact.FIRST_NAME, lUser.RndvContact.MIDDLE_NAME, lUser.RndvContact.LAST_NAME)
                    lResult.UserEmail = lUser.RndvContact.PRIMARY_EMAIL
                End If
            Else
                Dim lProfile As RndvUp = aAuthenticationInfo.TryGetUserProfile(aEntity.UP)
                If lProfile Is Nothing Then
                    Return Nothing
                End If
                lResult.UserProfileDescription = lProfile.DESCRIPTION
            End If
            Return lResult
        End Function

    End Class

End Namespace
