' A user as a customization object with a life cycle and attributes. It has a non-nullable decimal
' ID, a user name, a contact, an effective period, template and history flags, and its user
' profiles, all read-only.
Imports RnD.Model.Interfaces
Imports RnD.Model.BaseTypes
Imports RnD.Common.Enums

Namespace Model
    Public Interface IUser
        Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle, IHasAttributes

        ReadOnly Property ID As Decimal
        ReadOnly Property UserName As String
        ReadOnly Property Contact As IContact
        ReadOnly Property StatusDescription As String
        ReadOnly Property EffectiveTill As Nullable(Of DateTimeOffset)
        ReadOnly Property EffectiveFrom As Nullable(Of DateTimeOffset)
        ReadOnly Property IsTemplate As NullableBool
        ReadOnly Property LogHistory As NullableBool
        ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)
        ReadOnly Property UserProfiles As IReadOnlyCollection(Of IUserProfile)

    End Interface
End Namespace
