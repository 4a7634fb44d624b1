' Maps one access-right row, identified by the four-part key EN, IC, ICNODE and IINODE, to an
' entity. The right is held only as text in AR_STR, and the AccessRight property converts that
' text to and from the AccessRight enum on every read and write, so the two never drift apart.
Imports Rnd.Common
Imports Rnd.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums

Public Class RndvEnIiAc
    Inherits BaseEntity
    Implements IEntity, IAccessRightEntity

    Private _AR_STR As String

    <Attributes.EntityKey(1)>
    Public Property EN As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    <Attributes.EntityKey(4)>
    Public Property IINODE As Decimal
    Public Property UP As Decimal Implements IAccessRightEntity.UP
    Public Property US As Decimal Implements IAccessRightEntity.US

    ''' <summary>Gets or sets the <see cref='AccessRight'/> given to the access right as string.</summary>
    ''' <returns></returns>
    <Obsolete()>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>Gets or sets the access right.</summary>
    ''' <returns></returns>
    Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
        Get
            ' Nothing is cached: each read parses the current AR_STR through
            ' EdmFunctions.ConvertAccessRight.
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            ' The value is stored as its description text so the getter can turn it back into the
            ' enum, and AR_STR's protected setter is reached from here.
            AR_STR = value.GetDescription()
        End Set
    End Property

    'Properties and fields
    Public Overridable Property RndvEnIi As RndvEnIi

#Region "Overrides"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
