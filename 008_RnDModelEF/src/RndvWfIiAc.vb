' Maps an access-right record under the five-part key WF, IC, ICNODE, II, IINODE, with UP and US
' and a navigation to RndvWfIi. As in RndvWfIcAc, the right is kept as text in AR_STR and
' converted to and from the AccessRight enum.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvWfIiAc
    Inherits BaseEntity
    Implements IEntity, IAccessRightEntity
#Region " Properties "

    <EntityKey(1)>
    Public Property WF As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal
    <EntityKey(4)>
    Public Property II As Decimal
    <EntityKey(5)>
    Public Property IINODE As Decimal

    Public Property UP As Decimal Implements IAccessRightEntity.UP
    Public Property US As Decimal Implements IAccessRightEntity.US

    Private _AR_STR As String

    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(ByVal value As String)
            _AR_STR = value
        End Set
    End Property

#End Region
    Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
        Get
            ' The value is converted afresh on each read. A value that is written and then read
            ' back matches only as far as ConvertAccessRight maps each description back to its
            ' member.
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(ByVal value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

    Public Overridable Property RndvWfIi As RndvWfIi

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
