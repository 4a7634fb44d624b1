' Entity for an access right keyed by the five values PL, IC, ICNODE, II and IINODE, linked to its
' parent RndvPlIi. The right is kept as a string in AR_STR and presented through
' IAccessRightEntity as the AccessRight enum. EdmFunctions.ConvertAccessRight converts it on read
' and EnumExtensions.GetDescription on write, so outside code changes it through AccessRight.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvPlIiAc
    Inherits BaseEntity
    Implements IEntity, IAccessRightEntity

#Region "Primary Keys"

    <EntityKey(1)>
    Public Property PL As Decimal

    <EntityKey(2)>
    Public Property IC As Decimal

    <EntityKey(3)>
    Public Property ICNODE As Decimal

    ''' <summary>
    ''' II and IINODE extend the PL, IC and ICNODE key used by RndvPlIcAc, in positions 4 and 5.
    ''' </summary>
    <EntityKey(4)>
    Public Property II As Decimal

    <EntityKey(5)>
    Public Property IINODE As Decimal

#End Region ' Primary Keys


#Region "Standard Auditing Properties"
#Region "Extended Auditing Properties"
#End Region ' Extended Auditing Properties
#End Region ' Standard Auditing Properties

#Region "Other Properties"
    Public Property UP As Decimal Implements IAccessRightEntity.UP
    Public Property US As Decimal Implements IAccessRightEntity.US

#Region " Properties for IAccessRightEntity "
    Private _AR_STR As String

    ''' <summary>
    ''' Obsolete makes code that uses AR_STR get a warning, and its protected setter keeps outside
    ''' writes on AccessRight.
    ''' </summary>
    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
        Get
            ' Converts the stored string on each read; nothing is cached, so the result follows
            ' AR_STR.
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            ' Writes the description text of the enum value, which ConvertAccessRight must accept
            ' for the value to read back unchanged.
            AR_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property
#End Region ' Properties for IAccessRightEntity 

#End Region ' Other Properties

#Region "Navigation Properties"

    ''' <summary>
    ''' Overridable, as Entity Framework proxies need for lazy loading of the parent RndvPlIi.
    ''' </summary>
    Public Overridable Property RndvPlIi As RndvPlIi

#End Region ' Navigation Properties

#Region "Member Functions"

#End Region ' Member Functions

#Region " Overrides "

    Public Overrides Function ToString() As String
        Return RnD.Model.EF.RnDConnection.GetStringFunction(Me)
    End Function

#End Region ' Overrides

End Class
