' Stores an access right for an EN, IC and ICNODE triple together with UP and US; the right is
' kept as text in AR_STR and exposed as the AccessRight enum through IAccessRightEntity.
Option Explicit On
Option Infer Off
Option Strict On

Imports RnD.Common.Interfaces
Imports RnD.Common.Enums

Public Class RndvEnIcAc
    Inherits BaseEntity
    Implements RnD.Common.IEntity, IAccessRightEntity

    Private _AR_STR As String

    ''' <summary>
    ''' Empty parameterless constructor: creating an instance runs only base-class initialisation.
    ''' </summary>
    Public Sub New()

    End Sub

    <Attributes.EntityKey(1)>
    Public Property EN As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    Public Property UP As Decimal Implements IAccessRightEntity.UP
    Public Property US As Decimal Implements IAccessRightEntity.US

    <Obsolete()>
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
            ' The getter parses AR_STR with ConvertAccessRight while the setter writes
            ' GetDescription text, so both must agree on the format.
            Return Enums.EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(value As AccessRight)
            Me.AR_STR = value.GetDescription()
        End Set
    End Property

    Public Overridable Property RndvEnIc As RndvEnIc
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
