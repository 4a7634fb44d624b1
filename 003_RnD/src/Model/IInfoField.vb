' Describes one info field on an info card: where it sits under the card, its value as text and as
' a nullable Double, and settable layout, display and validation properties. It inherits the
' parent, life-cycle, value-list, sync, translation, spreadsheet and attribute contracts. It also
' exposes read-only documents and access rights, plus structured contents through BoM,
' BillOfMaterial, ComponentList and PPSG.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces


Namespace Model

    Public Interface IInfoField
        Inherits ICustomizationObjectWithParent
        Inherits Interfaces.ICustomizationObjectWithLifeCycle
        Inherits IStandardCustomizationObject
        Inherits BaseTypes.IHasValueList
        Inherits BaseTypes.ISynchronizable
        Inherits BaseTypes.ICustomizationObjectWithTranslations
        Inherits IHasSpreadSheet
        Inherits BaseTypes.IHasAttributes


        ''' <summary>
        ''' RootId, InfoCard and InfoCardNodeNumber tie the field to its card by value, in addition
        ''' to the inherited ParentInstance.
        ''' </summary>
        ReadOnly Property RootId As Nullable(Of Decimal)
        ReadOnly Property InfoCard As Nullable(Of Decimal)
        ReadOnly Property InfoCardNodeNumber As Nullable(Of Decimal)
        ReadOnly Property ID As Nullable(Of Decimal)
        ReadOnly Property InfoFieldNodeNumber As Nullable(Of Decimal)
        ReadOnly Property InfoFieldVersion As Nullable(Of Decimal)
        ReadOnly Property LifeCycleDescription As String
        ReadOnly Property StatusDescription As String

        Property LookUpPtr As Enums.LookUpPtrIE

        Property ShortDescription As String
        Property Align As String

        ''' <summary>
        ''' The value is held both as text and as a nullable Double; both can be set separately, and
        ''' the interface does not keep them in step.
        ''' </summary>
        Property InfoFieldValue As String
        Property InfoFieldValueF As Nullable(Of Double)

        Property Format As String

        ''' <summary>
        ''' PositionX and PositionY are non-nullable Decimals, so a field always has a position.
        ''' </summary>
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

        Property EffectiveFrom As Nullable(Of DateTimeOffset)
        Property EffectiveTill As Nullable(Of DateTimeOffset)

        Property ValidationCustomFunction As String

        ''' <summary>
        ''' Identifier is read-only, while most of the members around it can be set.
        ''' </summary>
        ReadOnly Property Identifier As String

        Property InheritAttribute As Enums.ThreeState

        Property RadioButtonGroup As String

        ReadOnly Property Documents As IReadOnlyCollection(Of IDocument)

        ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)

        ''' <summary>
        ''' BoM and BillOfMaterial are separate members with different Belmebex types.
        ''' </summary>
        ReadOnly Property BoM As Belmebex.IBillOfMaterial
        ReadOnly Property BillOfMaterial As Belmebex.ISpecificationBillOfMaterial
        ReadOnly Property ComponentList As ISpecificationComponentList
        ''' <summary>
        ''' ComponentList and PPSG expose further structured content through their own interfaces.
        ''' </summary>
        ReadOnly Property PPSG As IParameterProfileSpecificationGrid
    End Interface

End Namespace
