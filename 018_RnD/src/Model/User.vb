' Wraps a UserFullDTO as a read-only IUser. Every property reads the DTO, and the contact,
' attributes and profiles are turned into wrapper objects through WrapperConverter. Attributes and
' user profiles are loaded from the business object factory on first read when the DTO does not
' already hold any. CommitChanges does nothing, so no change to a user is saved through this
' class.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Utilities

Namespace Model
    Public Class User
        Inherits CustomizationObject(Of UserFullDTO, RndvUs)
        Implements IUser

        ''' <summary>
        ''' Parameterless constructor for use inside the assembly. It gives the base class no DTO or
        ''' API.
        ''' </summary>
        Friend Sub New()

        End Sub

        Public Sub New(aUserFullDto As UserFullDTO, aApi As API.IAPI)
            MyBase.New(aUserFullDto, aApi)
        End Sub

        Public ReadOnly Property ID As Decimal Implements IUser.ID
            Get
                ' InternalDTO.ID here and InternalDTO.Id below name the same member, because
                ' Visual Basic names are case-insensitive.
                Return InternalDTO.ID
            End Get
        End Property

        Public ReadOnly Property UserName As String Implements IUser.UserName
            Get
                Return InternalDTO.UserName
            End Get
        End Property

        Public ReadOnly Property Contact As IContact Implements IUser.Contact
            Get
                ' The contact is converted on every read and is not kept by this class.
                Return WrapperConverter.GetContact(InternalDTO.Contact, Me.API)
            End Get
        End Property

        Public ReadOnly Property IsActive As NullableBool Implements IUser.IsActive
            Get
                Return InternalDTO.Active
            End Get
        End Property

        Public ReadOnly Property StatusDescription As String Implements IUser.StatusDescription
            Get
                Return InternalDTO.StatusDescription
            End Get
        End Property

        Public ReadOnly Property EffectiveTill As DateTimeOffset? Implements IUser.EffectiveTill
            Get
                Return InternalDTO.EffectiveTill
            End Get
        End Property

        Public ReadOnly Property EffectiveFrom As DateTimeOffset? Implements IUser.EffectiveFrom
            Get
                Return InternalDTO.EffectiveFrom
            End Get
        End Property

        Public ReadOnly Property IsTemplate As NullableBool Implements IUser.IsTemplate
            Get
                Return InternalDTO.IsTemplate
            End Get
        End Property

        Public ReadOnly Property LogHistory As NullableBool Implements IUser.LogHistory
            Get
                Return InternalDTO.LogHistory
            End Get
        End Property

        Public ReadOnly Property AllowModify As AllowModify Implements IUser.AllowModify
            Get
                Return InternalDTO.AllowModify
            End Get
        End Property

        Public ReadOnly Property Status As Decimal? Implements IUser.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property

        Public ReadOnly Property LifeCycle As Decimal? Implements Global.RnD.Model.Interfaces.ICustomizationObjectWithLifeCycle.LifeCycle
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property

        Public ReadOnly Property LifeCycleVersion As Decimal? Implements Global.RnD.Model.Interfaces.ICustomizationObjectWithLifeCycle.LifeCycleVersion
            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property

        Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IUser.Attributes
            Get
                ' An empty list is treated like a missing one, so a user with no attributes
                ' queries the factory on every read. After loading, UpdateCopy is called with the
                ' DTO, which the profile load below does not do.
                If (InternalDTO.Attributes Is Nothing) OrElse (Not InternalDTO.Attributes.Any()) Then
                    InternalDTO.Attributes = InstanceAPI.BusinessObjectFactory.UserAttributes.GetAttributes(InternalDTO.Id)
                    UpdateCopy(InternalDTO)
                End If

                ' The attributes are wrapped using the RndvUsAu entity type, with this User passed
                ' along to the converter.
                Return WrapperConverter.GetAttributes(Of EF.RndvUsAu)(InternalDTO.Attributes, API, Me)
            End Get
        End Property

        Public ReadOnly Property UserProfiles As IReadOnlyCollection(Of IUserProfile) Implements IUser.UserProfiles
            Get
                If (InternalDTO.UserProfiles Is Nothing) OrElse (Not InternalDTO.UserProfiles.Any()) Then
                    ' Follows the same rule as attributes: Nothing or an empty list triggers a
                    ' load by the user's Id, and the result is stored in the DTO. The list is
                    ' copied again with ToList before it is wrapped.
                    InternalDTO.UserProfiles = InstanceAPI.BusinessObjectFactory.User.GetUserProfiles(InternalDTO.Id).ToList()
                End If

                Return WrapperConverter.GetUserProfiles(InternalDTO.UserProfiles.ToList(), API)
            End Get
        End Property

        Friend Overrides Sub CommitChanges()
            'Not yet supported
        End Sub
    End Class
End Namespace
