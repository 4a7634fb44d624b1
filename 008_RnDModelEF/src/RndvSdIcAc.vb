' Holds one user's access right on an account catalogue node. The key runs SD, IC, ICNODE, UP, US,
' then AR at position 7. The right is kept as text in _AR_STR. AR converts it to the AccessRight
' enum on read and back to its description on write.
Imports RnD.Common
Imports RnD.Common.Enums

''' <summary>
''' A user's acess to an Account Catalogue
''' </summary>
''' <remarks></remarks>
Public Class RndvSdIcAc

    Inherits BaseEntity
    Implements IEntity

    ''' <summary>
    ''' Backing text for the access right; only AR_STR reads or writes it.
    ''' </summary>
    Private _AR_STR As String

    <Global.RnD.Model.EF.Attributes.EntityKey(1)>
    Public Property SD As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(4)>
    Public Property UP As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(5)>
    Public Property US As Decimal

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' The setter is protected, so outside code changes the right only through AR.
    ''' </summary>
    <Obsolete> Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(ByVal value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Has no storage of its own. Each get re-parses AR_STR, and each set overwrites it with
    ''' value.GetDescription.
    ''' </summary>
    <Global.RnD.Model.EF.Attributes.EntityKey(7)>
    Public Property AR As AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(ByVal value As AccessRight)
            Me.AR_STR = value.GetDescription
        End Set
    End Property

End Class
