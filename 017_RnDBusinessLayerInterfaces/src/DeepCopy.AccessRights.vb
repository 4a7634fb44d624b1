' Builds copies of access-right DTOs for DeepCopy, with two overloads for each type. The
' one-argument form returns a new instance. The source/target form overwrites an existing object,
' but only after the HandleCounter and ShouldBreak checks. The key DTO carries only the user
' profile and user identifiers, while the full DTO adds user details and access fields.
Option Explicit On 
Option Strict On

Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

    ''' <summary>
    ''' Returns Nothing for a Nothing source; otherwise returns a fresh key whose two identifiers
    ''' match the source.
    ''' </summary>
    Public Shared Function Copy(ByVal source As AccessRightKeyDTO) As AccessRightKeyDTO
        If source Is Nothing Then Return Nothing
        Dim newTarget As New AccessRightKeyDTO

        newTarget.UserProfileId = source.UserProfileId
        newTarget.UserId = source.UserId

        Return newTarget
    End Function


    ''' <summary>
    ''' Omitting counter gives an empty ParamArray, which is what HandleCounter then receives. If
    ''' ShouldBreak returns True, Nothing comes back before target is touched, and the same happens
    ''' for a Nothing source or target.
    ''' </summary>
    Public Shared Function Copy(ByVal source As AccessRightKeyDTO, ByVal target As AccessRightKeyDTO, ByVal ParamArray counter() As Integer) As AccessRightKeyDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.UserProfileId = source.UserProfileId
        target.UserId = source.UserId

        Return target
    End Function


    Public Shared Function Copy(ByVal source As AccessRightDTO) As AccessRightDTO
        If source Is Nothing Then Return Nothing
        Dim newTarget As New AccessRightDTO

        newTarget.UserProfileId = source.UserProfileId
        newTarget.UserId = source.UserId
        newTarget.UserProfileDescription = source.UserProfileDescription
        newTarget.UserName = source.UserName
        newTarget.UserFullName = source.UserFullName
        newTarget.UserEmail = source.UserEmail
        newTarget.AccessType = source.AccessType
        newTarget.AccessRightType = source.AccessRightType
        newTarget.AccessRightDescription = source.AccessRightDescription

        Return newTarget
    End Function


    ''' <summary>
    ''' Overwrites the nine listed properties on target and returns that same instance, so a Nothing
    ''' result cannot tell a ShouldBreak stop from missing input.
    ''' </summary>
    Public Shared Function Copy(ByVal source As AccessRightDTO, ByVal target As AccessRightDTO, ByVal ParamArray counter() As Integer) As AccessRightDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.UserProfileId = source.UserProfileId
        target.UserId = source.UserId
        target.UserProfileDescription = source.UserProfileDescription
        target.UserName = source.UserName
        target.UserFullName = source.UserFullName
        target.UserEmail = source.UserEmail
        target.AccessType = source.AccessType
        target.AccessRightType = source.AccessRightType
        target.AccessRightDescription = source.AccessRightDescription

        Return target
    End Function

End Class
