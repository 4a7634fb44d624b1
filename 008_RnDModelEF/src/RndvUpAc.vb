' Represents a row keyed by UP_ID, VERSION, UP, US and an access right. The access right is kept
' as text in AR_STR and exposed as an AccessRight through AR.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvUpAc
    Inherits BaseEntity
    Implements IEntity

    Private _AR_STR As String

    <EntityKey(1)>
    Public Property UP_ID As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property UP As Decimal
    <EntityKey(4)>
    Public Property US As Decimal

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
    ''' Each read converts AR_STR through EdmFunctions.ConvertAccessRight, and each write stores the
    ''' enum's GetDescription text, which is the only state kept.
    ''' </summary>
    <EntityKey(6)>
    Public Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
