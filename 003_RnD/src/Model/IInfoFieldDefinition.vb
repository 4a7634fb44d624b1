' Describes the definition an info field is built from. It has nearly the same layout, display and
' validation members as IInfoField, but lacks the card position, the Double value, the spreadsheet
' and the structured contents. It holds its ValueList directly as a settable list, adds a
' read-only CommentRequired flag, and exposes documents, attributes and access rights as read-only
' collections.
Imports System.Collections.Generic
Imports RnD.Common.Model
Imports RnD.Common
Imports RnD.Model.Interfaces


Namespace Model

    Public Interface IInfoFieldDefinition
        Inherits Interfaces.ICustomizationObjectWithLifeCycle
        Inherits IStandardCustomizationObject


        ReadOnly Property ID As Nullable(Of Decimal)
        ReadOnly Property InfoFieldNodeNumber As Nullable(Of Decimal)
        ReadOnly Property InfoFieldVersion As Nullable(Of Decimal)
        ReadOnly Property LifeCycleDescription As String
        ReadOnly Property StatusDescription As String

        ''' <summary>
        ''' ShortDescription is read-only here, though it can be set on IInfoField.
        ''' </summary>
        ReadOnly Property ShortDescription As String

        Property LookUpPtr As Enums.LookUpPtrIE

        Property Align As String

        Property InfoFieldValue As String

        Property Format As String

        Property PositionX As Decimal
        Property PositionY As Decimal

        Property IsProtected As Enums.ThreeState
        Property IsMandatory As Enums.ThreeState
        Property IsHidden As Enums.ThreeState

        Property DisplayTitle As String
        Property DisplayLength As Decimal

        Property DisplayType As Enums.DisplayType
        Property DisplayRows As Decimal

        Property InfoFieldClass As String

        Property LogHistory As Enums.NullableBool


        Property SqlValue As String
        ''' <summary>
        ''' ValueList has a setter, so the whole list can be replaced, not only its items.
        ''' </summary>
        Property ValueList As List(Of IValueListItem)

        Property EffectiveFrom As Nullable(Of DateTimeOffset)
        Property EffectiveTill As Nullable(Of DateTimeOffset)

        Property ValidationCustomFunction As String

        Property InheritAttribute As Enums.ThreeState
        ''' <summary>
        ''' CommentRequired appears only on the definition, not on IInfoField.
        ''' </summary>
        ReadOnly Property CommentRequired As Enums.NullableBool

        ReadOnly Property Documents As IReadOnlyCollection(Of IDocument)

        ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)

        ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)
    End Interface

End Namespace
