' Maps an access-right record with the three-part key WF, IC, ICNODE, plus UP and US. The right is
' stored as text in AR_STR and exposed as the AccessRight enum, converted on every read and write.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvWfIcAc
    Inherits BaseEntity
    Implements IEntity, IAccessRightEntity
#Region " Properties "

    <EntityKey(1)>
    Public Property WF As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal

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
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(ByVal value As AccessRight)
            ' Stores the enum's description text, not its number.
            AR_STR = value.GetDescription()
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
