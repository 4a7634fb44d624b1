' Defines a bill-of-materials item entity whose composite key combines the parent search key,
' version, level, alternative, usage, item number and node values, and whose history attributes
' link it to separate history and history-detail types. Audit data flows through the IAuditable
' members, and the entity hands itself out as its own auditable entity. The make-up flag is stored
' as a string and exposed as a NullableBool by converting in both directions on each access.
Imports System.Data.Entity
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

<Attributes.HistoryTable(GetType(Model.EF.RndvBomItemHs)), Attributes.HistoryDetails(GetType(Model.EF.RndvBomItemHsDetails))>
Public Class RndvBomItem
    Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity

    ' Search Key (Parent)
    <Attributes.EntityKey(1)> Public Property SP As Decimal ', virtual
    ', virtual
    Public Property SP_VALUE As String
    <Attributes.EntityKey(3)> Public Property SP_VERSION As Decimal ', virtual

    ' Level
    <Attributes.EntityKey(4)> Public Property LO As Decimal

    'Alternative
    '1 , default alternative
    <Attributes.EntityKey(5)> Public Property ALTERNATIVE As Decimal

    '1 Material
    '3 Recipe Header
    <Attributes.EntityKey(6)> Public Property BOM_USAGE As Decimal

    <Attributes.EntityKey(7)> Public Property ITEM_NUMBER As Decimal

    'Item no Node
    Public Property IC As Decimal
    <Attributes.EntityKey(9)> Public Property ICNODE As Decimal
    Public Property II As Decimal 'no use
    <Attributes.EntityKey(11)> Public Property IINODE As Decimal

    'Search Key Child
    Public Property COMPONENT_SP As Decimal 'virtual
    Public Property COMPONENT_SP_VALUE As String 'virtual
    Public Property COMPONENT_VERSION As Decimal?

    '0 - Location_Header, 1 - Location_Item
    Public Property COMPONENT_LOCATION As Decimal

    Public Property QUANTITY As Decimal?

    'SHOW PLNT.UOM ONLY
    Public Property UOM As String

    Public Property CONV_FACTOR As Decimal?
    'SHOW PLNT.UOM ONLY
    Public Property TO_UNIT As String

    Public Property YIELD As Decimal
    Public Property ASSEMBLY_SCRAP As Decimal?
    Public Property COMPONENT_SCRAP As Decimal?
    Public Property LEAD_TIME_OFFSET As Decimal?

    Public Property ITEM_CATEGORY As String
    Public Property ISSUE_LOCATION As String
    Public Property CALC_FLAG As String

    '0-Standard (?)
    '1-Document
    '2-Regulatory
    '3-Non-Stocked
    '4-Declaration
    '5 - Packaging
    Public Property BOM_ITEM_TYPE As String

    Public Property MIN_QTY As Decimal?
    Public Property MAX_QTY As Decimal?
    Public Property CODE As String
    Public Property ALT_GROUP As String
    Public Property ALT_PRIORITY As Decimal
    Public Property RELEVENCY_TO_COSTING As String
    Public Property BULK_MATERIAL As String
    Public Property FIXED_QTY As String
    ''' <summary>
    ''' Backing string for the make-up flag; it is the only stored form, and MAKE_UP reads and
    ''' writes it.
    ''' </summary>
    Private _MAKE_UP_STR As String
    ''' <summary>
    ''' The setter is Protected, so outside code changes this value only through MAKE_UP.
    ''' </summary>
    <Obsolete()> Public Property MAKE_UP_STR As String
        Get
            Return _MAKE_UP_STR
        End Get
        Protected Set(value As String)
            _MAKE_UP_STR = value
        End Set
    End Property
    Public Property MAKE_UP As NullableBool
        Get
            ' Converts the stored string on every read, with no cached enum value.
            Dim eMAKE_UP As NullableBool = Model.EF.Enums.EdmFunctions.ConvertNullableBool(MAKE_UP_STR)

            Return eMAKE_UP
        End Get
        Set(value As NullableBool)
            Dim eMAKE_UP As NullableBool = value
            ' Stores the enum's description text, so a value set here reads back through
            ' ConvertNullableBool in the getter.
            MAKE_UP_STR = eMAKE_UP.GetDescription
        End Set
    End Property

    Public Property NOTES As String

    Private Property mWHAT As String
    ''' <summary>
    ''' Request Parameter indicating the type of action being performed.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Set(value As String)
            ' Once WHAT holds the EDIT_ITEM description it can no longer be changed: setting "A",
            ' then EDIT_ITEM, then "B" leaves EDIT_ITEM. Any other value, including Nothing, can
            ' be overwritten.
            If mWHAT <> Global.RnD.Common.Enums.What.EDIT_ITEM.GetDescription() Then mWHAT = value
        End Set
        Get
            Return mWHAT
        End Get
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' Indicates if a history will be recorded.  Default is True
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returns the entity itself, so its own audit fields serve as the auditable record.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Starts as an empty HashSet so items can be added before the collection is loaded.
    ''' </summary>
    Public Overridable Property RndvBomItemAu() As ICollection(Of RndvBomItemAu) = New HashSet(Of RndvBomItemAu)
    Public Overridable Property RndvBomHeader As RndvBomHeader

    Public Overrides Function ToString() As String
        ' Text form comes from the shared connection formatter, the same one RndvBomImplosion
        ' uses.
        Return Model.EF.RnDConnection.GetStringFunction(Me)
    End Function

End Class
