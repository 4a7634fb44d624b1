' Maps an access-right row keyed by IE and VERSION, tied to the RndvIeHs history type by the
' HistoryTable attribute. The access right is stored as a description string and exposed as the
' AccessRight enum, while UP and US complete IAccessRightEntity. The IAuditable members carry the
' audit action and sequence numbers. The entity returns itself as its own auditable entity.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvIeHs))>
Public Class RndvIeAc
    Inherits BaseEntity
    Implements IEntity,
               IAuditable,
               IHasAuditableEntity,
               IAccessRightEntity

#Region "Properties"

    <EntityKey(1)>
    Public Property IE As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property UP As Decimal _
        Implements IAccessRightEntity.UP

    Public Property US As Decimal _
        Implements IAccessRightEntity.US

    Private _AR_STR As String

    ''' <summary>
    ''' The Protected setter and Obsolete mark steer writes through AccessRight, which keeps the
    ''' stored text equal to a GetDescription result.
    ''' </summary>
    <Obsolete>
    Public Property AR_STR As String
        Protected Set(ar As String)
            _AR_STR = ar
        End Set
        Get
            Return _AR_STR
        End Get
    End Property

    Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String _
        Implements IAuditable.WHAT
        Set(value As String)
            ' Once WHAT holds the SystemDelete description, it ignores later values. For example,
            ' setting SystemDelete and then any other action leaves SystemDelete in place.
            If mWHAT <> RnD.Common.Enums.What.SystemDelete.GetDescription Then mWHAT = value
        End Set
        Get
            Return mWHAT
        End Get
    End Property

    Public Property WHAT_DESCRIPTION As String _
        Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal _
        Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal _
        Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History recording is on by default for every new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True _
        Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable _
        Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Functions"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
