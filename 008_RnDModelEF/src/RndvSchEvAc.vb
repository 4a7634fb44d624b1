' Access-right entity for a single EV, linked to a user or profile through UP and US. The right is
' stored as description text in AR_STR and exposed as the AccessRight enum. Unlike the SCH access
' entity, it is not auditable.
Imports RnD.Common.Enums

Partial Public Class RndvSchEvAc
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.Interfaces.IAccessRightEntity

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    <Model.EF.Attributes.EntityKey(1)>
    Public Property EV As Decimal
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
    ''' Writing stores the enum's description in AR_STR. Reading converts that text back with
    ''' ConvertAccessRight.
    ''' </summary>
    Public Property AccessRight As Common.Enums.AccessRight Implements Common.Interfaces.IAccessRightEntity.AccessRight
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As Common.Enums.AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' Navigation to the owning RndvSchEv record.
    ''' </summary>
    Public Overridable Property RndvSchEv As Model.EF.RndvSchEv

End Class
