' Maps an access-right row for a BOM explosion, keyed by BOM_EXP_NO, MOP_SEQ_NO and SEQ, with a
' navigation property to its RndvBomExplosion. The right is stored as text in AR_STR and exposed
' as the AccessRight enum.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvBomExplosionAc
    Inherits BaseEntity
    Implements IEntity, IAccessRightEntity

    <EntityKey(1)>
    Public Property BOM_EXP_NO() As Decimal

    <EntityKey(2)>
    Public Property MOP_SEQ_NO() As Decimal

    <EntityKey(3)>
    Public Property SEQ() As Decimal

    Public Property UP() As Decimal Implements IAccessRightEntity.UP
    Public Property US() As Decimal Implements IAccessRightEntity.US


    Private _AR_STR As String
    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' The getter converts AR_STR through EdmFunctions.ConvertAccessRight, and the setter stores
    ''' the value's description. This property is the only public way to write AR_STR, because that
    ''' property's setter is protected.
    ''' </summary>
    Public Property AccessRight() As AccessRight Implements IAccessRightEntity.AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(ByVal value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    Public Overridable Property RndvBomExplosion() As RndvBomExplosion


    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class
