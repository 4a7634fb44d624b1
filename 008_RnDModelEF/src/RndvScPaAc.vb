' Holds one row keyed by SC, PG, PGNODE, PA and PANODE, whose history table is RndvScPaHs as named
' in the HistoryTable attribute. The access right is stored as text in AR_STR, and AccessRight and
' AR convert between that text and the AccessRight enum. The entity serves as its own IAuditable
' source, carrying WHAT, WHAT_DESCRIPTION, TR_SEQ, EV_SEQ and EnableHistory for the audit code.
Imports RnD.Common
Imports RnD.Common.Enums.EnumExtensions

<Attributes.HistoryTable(GetType(RndvScPaHs))>
Public Class RndvScPaAc
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IAuditable
    Implements Common.Interfaces.IHasAuditableEntity
    Implements Common.Interfaces.IAccessRightEntity

    <Attributes.EntityKey(1)>
    Public Overloads Property SC As Decimal
    <Attributes.EntityKey(2)>
    Public Overloads Property PG As Decimal
    <Attributes.EntityKey(3)>
    Public Overloads Property PGNODE As Decimal
    <Attributes.EntityKey(4)>
    Public Overloads Property PA As Decimal
    <Attributes.EntityKey(5)>
    Public Overloads Property PANODE As Decimal
    Public Overloads Property UP As Decimal Implements Common.Interfaces.IAccessRightEntity.UP
    Public Overloads Property US As Decimal Implements Common.Interfaces.IAccessRightEntity.US
    <Obsolete>
    Public Overloads Property AR_STR As String
        Protected Set(ByVal value As String)
            _AR_STR = value
        End Set
        Get
            Return _AR_STR
        End Get
    End Property
    Private _AR_STR As String

    ' The AR column as the access right; AccessRight reads and writes it.
    Public Property AR As AccessRight
        Get
            Return AccessRight
        End Get
        Set(value As AccessRight)
            AccessRight = value
        End Set
    End Property
    ''' <summary>
    ''' The setter stores the enum's description text in AR_STR, and the getter parses AR_STR back
    ''' with EdmFunctions.ConvertAccessRight. A value survives a round trip only when these two
    ''' conversions agree.
    ''' </summary>
    Public Overloads Property AccessRight As Common.Enums.AccessRight _
        Implements Common.Interfaces.IAccessRightEntity.AccessRight
        Set(ByVal value As Common.Enums.AccessRight)
            AR_STR = GetDescription(value)
        End Set
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
    End Property

    Private Property mWHAT As String
    Public Overloads Property WHAT As String Implements Common.History.IAuditable.WHAT
        Set(ByVal value As String)
            ' Once WHAT holds the ENTITY_INSERTED description, every later assignment is ignored,
            ' so a row marked as inserted keeps that marker through further edits.
            If mWHAT <> GetDescription(Common.Enums.What.ENTITY_INSERTED) Then
                mWHAT = value
            End If
        End Set
        Get
            Return mWHAT
        End Get
    End Property
    Public Overloads Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Overloads Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Overloads Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    ''' <summary>
    ''' Starts as True for every new instance.
    ''' </summary>
    Public Overloads Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    Public Overloads ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Returns the instance itself, so the entity is its own auditable record.
            Return Me
        End Get
    End Property
    Public Overridable Property RndvScPa As RndvScPa

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
