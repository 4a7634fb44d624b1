' Wraps a UserProfileHeaderDTO as a read-only IUserProfile whose values come straight from the
' DTO. The users of a profile are fetched from the business object factory by profile Id and
' Version on first read. They are kept in a private list, which WrapperConverter turns into IUser
' wrappers on each access.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Utilities

Namespace Model
    Public Class UserProfile
        Inherits CustomizationObject(Of UserProfileHeaderDTO, RndvUp)
        Implements IUserProfile

        Friend Sub New()

        End Sub

        Public Sub New(aUserProfile As UserProfileHeaderDTO, aApi As API.IAPI)
            MyBase.New(aUserProfile, aApi)
        End Sub

        ''' <summary>
        ''' Scripts reach this property as IUserProfile.UserProfileId and the next one as
        ''' IUserProfile.Active.
        ''' </summary>
        Public ReadOnly Property UserProfileId As Decimal Implements IUserProfile.UserProfileId
            Get
                Return InternalDTO.Id
            End Get
        End Property

        Public ReadOnly Property Version As Decimal Implements IUserProfile.Version
            Get
                Return InternalDTO.Version
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IUserProfile.Description
            Get
                Return InternalDTO.Description
            End Get
        End Property

        Public ReadOnly Property EffectiveFrom As DateTimeOffset? Implements IUserProfile.EffectiveFrom
            Get
                Return InternalDTO.EffectiveFrom
            End Get
        End Property

        Public ReadOnly Property EffectiveTill As DateTimeOffset? Implements IUserProfile.EffectiveTill
            Get
                Return InternalDTO.EffectiveTill
            End Get
        End Property

        Public ReadOnly Property Active As NullableBool Implements IUserProfile.Active
            Get
                Return InternalDTO.Active
            End Get
        End Property

        Public ReadOnly Property Users As IReadOnlyCollection(Of IUser) Implements IUserProfile.Users
            Get
                ' Only Nothing triggers a fetch, so an empty result is cached and not queried
                ' again, unlike the lists in User.
                If mUsers Is Nothing Then
                    mUsers = InstanceAPI.BusinessObjectFactory.UserProfile.GetUsers(InternalDTO.Id, InternalDTO.Version).ToList()
                End If
                Return WrapperConverter.GetUsers(mUsers, API)
            End Get
        End Property

        ''' <summary>
        ''' Raw user DTOs for this profile's Id and Version. The list stays Nothing until Users is
        ''' first read, and it is never reloaded after that.
        ''' </summary>
        Private mUsers As List(Of UserFullDTO)

        Friend Overrides Sub CommitChanges()
            ' Nothing can be changed
        End Sub
    End Class
End Namespace
