Imports RnD.Common
Imports RnD.Model.BaseTypes

Namespace Model
''' <summary>
''' Represents an access right on a specific object applied to an user profile or/and to an user
''' </summary>
Public Interface IAccessRight
    Inherits ICustomizationObjectWithParent
    ''' <summary>
    ''' The description of the user profile to which the access right applies
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property UserProfileDescription As String
    ''' <summary>
    ''' The database id of the user profile to which the access right applies
    ''' </summary>
    ''' <returns></returns>
    Property UserProfileId As String
    ''' <summary>
    ''' The database id of the user to which the access right applies
    ''' </summary>
    ''' <returns></returns>
    Property UserId As String
    ''' <summary>
    ''' The name of the user to which the access right applies
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property UserName As String
    ''' <summary>
    ''' The full name of the user to which the access right applies
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property UserFullName As String
    ''' <summary>
    ''' The email of the user to which the access right applies
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property UserEmail As String
    ''' <summary>
    ''' The type of the parent on which the access right applies
    ''' </summary>
    ''' <returns></returns>
    Property AccessType As String
    ''' <summary>
    ''' The type of the parent on which the access right applies
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property AccessRightType As Enums.AccessRightType
End Interface

End Namespace
