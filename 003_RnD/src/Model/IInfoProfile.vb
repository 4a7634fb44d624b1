' Describes an info profile with a nullable ID and version and an access right. It has a settable
' effective window, class, description and window size, along with protection, visibility and
' history flags, plus read-only attributes and access rights.
Imports System.Collections.Generic
Imports RnD.Common
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces


Namespace Model

    Public Interface IInfoProfile
        Inherits ICustomizationObjectWithLifeCycle
        Inherits IStandardCustomizationObject
        Inherits BaseTypes.IHasAttributes

        ReadOnly Property ID As Nullable(Of Decimal)
        ReadOnly Property Version As Nullable(Of Decimal)

        ReadOnly Property AccessRight As Enums.AccessRight

        Property EffectiveFrom As Nullable(Of DateTimeOffset)
        Property EffectiveTill As Nullable(Of DateTimeOffset)

        Property InfoProfileClass As String
        Property Description As String
        ''' <summary>
        ''' WindowSizeX and WindowSizeY are non-nullable, like the same pair on IInfoCard.
        ''' </summary>
        Property WindowSizeX As Decimal
        Property WindowSizeY As Decimal
        Property IsProtected As Enums.ThreeState
        Property IsHidden As Enums.ThreeState
        Property LogHistory As Enums.NullableBool

        ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)
        ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)

    End Interface

End Namespace
