' Access-right row for the key RP, VERSION, UP and US, exposing the right as the AccessRight enum
' AR while the value is held in the string AR_STR.
Imports RnD.Common
Imports RnD.Common.Enums

Public Class RndvRpAc
    Inherits Model.EF.BaseEntity
    Implements IEntity

    Private _AR_STR As String

    <Attributes.EntityKey(1)> Public Property RP As Decimal
    <Attributes.EntityKey(2)> Public Property VERSION As Decimal
    <Attributes.EntityKey(3)> Public Property UP As Decimal
    <Attributes.EntityKey(4)> Public Property US As Decimal
    <Obsolete> Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Each read converts AR_STR with ConvertAccessRight and each write stores the enum's
    ''' description, so AR and AR_STR never diverge; outside code changes the string only through
    ''' AR.
    ''' </summary>
    <Attributes.EntityKey(6)> Public Property AR As AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight([AR_STR])
        End Get
        Set(value As AccessRight)
            [AR_STR] = value.GetDescription()
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
