' Defines three entity classes for BOM header records, each identified by the same seven Decimal
' key parts, which are numbered through EntityKey. RndvBomHeaderAc holds access data for a header:
' a stored string AR_STR that the AccessRight property converts to and from the AccessRight enum,
' plus a navigation property to the header. RndvBomHeaderHs stores one audit event per row, and
' RndvBomHeaderHsDetails stores single property changes as old and new string values. Each
' ToString defers to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvBomHeaderAc
    Inherits BaseEntity
    Implements IEntity, IAccessRightEntity

    ''' <summary>
    ''' Backing field for the RndvBomHeader navigation property.
    ''' </summary>
    Private _RndvBomHeader As RndvBomHeader
    ''' <summary>
    ''' Backing field for AR_STR, written either through its Protected setter or through the
    ''' AccessRight setter.
    ''' </summary>
    Private _AR_STR As String

    ''' <summary>
    ''' The EntityKey numbers give each part's position in the composite key, from 1 to 7.
    ''' </summary>
    <EntityKey(1)>
    Public Property SP As Decimal

    <EntityKey(2)>
    Public Property SP_VERSION As Decimal

    <EntityKey(3)>
    Public Property LO As Decimal

    <EntityKey(4)>
    Public Property ALTERNATIVE As Decimal

    <EntityKey(5)>
    Public Property BOM_USAGE As Decimal

    <EntityKey(6)>
    Public Property ICNODE As Decimal

    <EntityKey(7)>
    Public Property IINODE As Decimal

    Public Property UP As Decimal Implements IAccessRightEntity.UP

    Public Property US As Decimal Implements IAccessRightEntity.US

#Region "DbProperties"
    ''' <summary>
    ''' Marked Obsolete, so direct use draws a compiler warning; AccessRight is the public typed way
    ''' to read and write this value, and the Protected setter keeps outside code from writing the
    ''' raw string.
    ''' </summary>
    <Obsolete>
    Public Property [AR_STR]() As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
#End Region

    Public Property AccessRight As RnD.Common.Enums.AccessRight Implements IAccessRightEntity.AccessRight
        Get
            ' Converts the stored string on every read, so there is no separate enum value to keep
            ' in step with AR_STR.
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As RnD.Common.Enums.AccessRight)
            ' Stores the enum value's description text, not its name or number, so AR_STR holds
            ' whatever description that value carries.
            AR_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' Overridable, so a derived class can replace the accessors.
    ''' </summary>
    Public Overridable Property RndvBomHeader As RndvBomHeader
        Set(value As RndvBomHeader)
            _RndvBomHeader = value
        End Set
        Get
            Return _RndvBomHeader
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Audit event row carrying who, what, when and why for a change to a header.
''' </summary>
Public Class RndvBomHeaderHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    <EntityKey(1)>
    Public Property SP As Decimal

    <EntityKey(2)>
    Public Property SP_VERSION As Decimal

    <EntityKey(3)>
    Public Property LO As Decimal

    <EntityKey(4)>
    Public Property ALTERNATIVE As Decimal

    <EntityKey(5)>
    Public Property BOM_USAGE As Decimal

    <EntityKey(6)>
    Public Property IINODE As Decimal

    <EntityKey(7)>
    Public Property ICNODE As Decimal

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO

    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT As String Implements IStandardAuditEntity.WHAT

    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION

    ''' <summary>
    ''' DateTimeOffset keeps the offset as well as the moment of the event.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE

    Public Property WHY As String Implements IStandardAuditEntity.WHY

    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ

    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS

    ''' <summary>
    ''' Nullable, so an event can be logged without a language.
    ''' </summary>
    Public Property LANG_ID As Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Holds one changed property per row; TR_SEQ and EV_SEQ match the fields on RndvBomHeaderHs, so
''' detail rows can be grouped under an event.
''' </summary>
Public Class RndvBomHeaderHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <EntityKey(1)>
    Public Property SP As Decimal

    <EntityKey(2)>
    Public Property SP_VERSION As Decimal

    <EntityKey(3)>
    Public Property LO As Decimal

    <EntityKey(4)>
    Public Property ALTERNATIVE As Decimal

    <EntityKey(5)>
    Public Property BOM_USAGE As Decimal

    <EntityKey(6)>
    Public Property IINODE As Decimal

    <EntityKey(7)>
    Public Property ICNODE As Decimal

    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ

    ''' <summary>
    ''' Bracketed because PROPERTY is a reserved word in Visual Basic.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    ''' <summary>
    ''' Old and new values are held as strings, whatever the type of the changed property.
    ''' </summary>
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
