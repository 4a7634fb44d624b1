' Entity class for an access-right row keyed on RQ, IC and ICNODE, holding UP, US and the right,
' with a navigation to RndvRqIc. As in RndvRqAc, the right lives as text in AR_STR and AccessRight
' converts it on each read and write. This type, however, carries no audit fields or history
' attribute.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces


Public Class RndvRqIcAc
    Inherits BaseEntity
    Implements IEntity
    Implements IAccessRightEntity


#Region " Methods "

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

#Region " Properties "

    <Model.EF.Attributes.EntityKey(1)> Public Property RQ As Decimal

    <Model.EF.Attributes.EntityKey(2)> Public Property IC As Decimal

    <Model.EF.Attributes.EntityKey(3)> Public Property ICNODE As Decimal

    Public Property UP As Decimal Implements IAccessRightEntity.UP

    Public Property US As Decimal Implements IAccessRightEntity.US

    Private _AR_STR As String

    <Obsolete> Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Setting stores value.GetDescription into AR_STR, and reading passes AR_STR back through
    ''' ConvertAccessRight.
    ''' </summary>
    Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

#End Region

#Region " Navigation "

    Public Overridable Property RndvRqIc As RndvRqIc

#End Region

End Class
