' A versioned user profile with a description, effective period, active flag and its users, all
' read-only. Each IUser in Users in turn lists its profiles through UserProfiles.
Imports RnD.Common.Enums
Imports RnD.Model.Interfaces


Namespace Model

    Public Interface IUserProfile
        Inherits IStandardCustomizationObject

        ReadOnly Property UserProfileId As Decimal

        ReadOnly Property Version As Decimal

        ReadOnly Property Description As String

        ReadOnly Property EffectiveTill As Nullable(Of DateTimeOffset)

        ReadOnly Property EffectiveFrom As Nullable(Of DateTimeOffset)

        ReadOnly Property Users As IReadOnlyCollection(Of IUser)

        ReadOnly Property Active As NullableBool

    End Interface
End Namespace
