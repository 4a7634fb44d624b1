' Stores an access right for one EN together with UP and US, keeping the right as text in AR_STR
' and presenting it to IAccessRightEntity callers as the AccessRight enum.
Option Explicit On
Option Infer Off
Option Strict On

Imports RnD.Common.Interfaces
Imports RnD.Common.Enums

Public Class RndvEnAc
    Inherits BaseEntity
    Implements RnD.Common.IEntity, IAccessRightEntity

    Private _AR_STR As String

    <Attributes.EntityKey(1)>
    Public Property EN As Decimal
    Public Property UP As Decimal Implements IAccessRightEntity.UP
    Public Property US As Decimal Implements IAccessRightEntity.US

    ''' <summary>
    ''' Obsolete with a protected setter, so outside code can only read the raw text and must write
    ''' through AccessRight.
    ''' </summary>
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
            ' Reading reverses the setter, so a value round-trips only if ConvertAccessRight
            ' accepts the text GetDescription produced.
            Return Enums.EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(value As AccessRight)
            Me.AR_STR = value.GetDescription()
        End Set
    End Property

    Public Overridable Property RndvEn As RndvEn
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
