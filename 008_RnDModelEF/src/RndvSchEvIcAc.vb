' Access-right entity for a single node inside an IC under an EV. The row is identified by EV, IC
' and ICNODE and tied to a user or profile through UP and US. The right is kept as description
' text in AR_STR and read or written through the AccessRight enum, and it links back to its
' RndvSchEvIc parent.
Imports RnD.Common.Enums

Partial Public Class RndvSchEvIcAc
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.Interfaces.IAccessRightEntity

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' EV, IC and ICNODE are key parts 1 to 3. All three must be set to identify one row.
    ''' </summary>
    <Model.EF.Attributes.EntityKey(1)>
    Public Property EV As Decimal
    <Model.EF.Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Model.EF.Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    Public Property UP As Decimal Implements RnD.Common.Interfaces.IAccessRightEntity.UP
    Public Property US As Decimal Implements RnD.Common.Interfaces.IAccessRightEntity.US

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
    ''' This is the only public way to change the right, because AR_STR has a protected setter. The
    ''' text round-trips through GetDescription and ConvertAccessRight.
    ''' </summary>
    Public Property AccessRight As Common.Enums.AccessRight Implements Common.Interfaces.IAccessRightEntity.AccessRight
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As Common.Enums.AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    Public Overridable Property RndvSchEvIc As Model.EF.RndvSchEvIc

End Class
