' Holds one user's access right on an item node within a catalogue node. It is keyed by SD, IC,
' ICNODE, II, IINODE, UP and US, then AR at position 9. Like the account-catalogue access class,
' it stores the right as text and exposes it as the AccessRight enum through AR.
Imports RnD.Common
Imports RnD.Common.Enums

''' <summary>
''' A user's access to an item Catalogue
''' </summary>
''' <remarks></remarks>
Public Class RndvSdIiAc

    Inherits BaseEntity
    Implements IEntity

    ''' <summary>
    ''' Backing text for the access right; only AR_STR touches it.
    ''' </summary>
    Private _AR_STR As String

    <Global.RnD.Model.EF.Attributes.EntityKey(1)>
    Public Property SD As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    ''' <summary>
    ''' II and IINODE extend the catalogue key down to a single item node.
    ''' </summary>
    <Global.RnD.Model.EF.Attributes.EntityKey(4)>
    Public Property II As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(5)>
    Public Property IINODE As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(6)>
    Public Property UP As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(7)>
    Public Property US As Decimal

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' The protected setter leaves AR as the only public way to change the stored text.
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
    ''' Reads parse AR_STR through ConvertAccessRight, and writes store value.GetDescription. Both
    ''' directions must agree for a value to round-trip.
    ''' </summary>
    <Global.RnD.Model.EF.Attributes.EntityKey(9)>
    Public Property AR As AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(ByVal value As AccessRight)
            Me.AR_STR = value.GetDescription
        End Set
    End Property

End Class
