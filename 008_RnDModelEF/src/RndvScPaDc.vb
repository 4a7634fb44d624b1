' An auditable entity keyed by seven decimals, ending in DC and VERSION, that also carries
' assignment details and a last comment. It returns itself as its own auditable entity. Its
' HistoryTable and HistoryDetails attributes name RndvScPaHs and RndvScPaDcHsDetails as the types
' used for its history. The WHAT setter makes a Skip marker stick: once WHAT holds Skip's
' description, later assignments are ignored.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvScPaHs))> <HistoryDetails(GetType(RndvScPaDcHsDetails))>
Public Class RndvScPaDc : Inherits BaseEntity : Implements IEventRules, IEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IEntityWithLastComment

    <EntityKey(1)> Public Property SC As Decimal
    <EntityKey(2)> Public Property PG As Decimal
    <EntityKey(3)> Public Property PGNODE As Decimal
    <EntityKey(4)> Public Property PA As Decimal
    <EntityKey(5)> Public Property PANODE As Decimal
    <EntityKey(6)> Public Property DC As Decimal
    <EntityKey(7)> Public Property VERSION As Decimal

    Public Property LAST_COMMENT As String Implements Common.Interfaces.IEntityWithLastComment.LAST_COMMENT
    Public Property ASSIGN_DATE As DateTimeOffset?
    Public Property ASSIGNED_BY As Decimal?

    Private Property mWHAT As String

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The test checks the current value, not the incoming one. Assigning Skip itself is
            ' accepted, and after that every assignment to WHAT is dropped for the life of this
            ' instance.
            If (mWHAT <> Common.Enums.What.Skip.GetDescription()) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    ''' <summary>
    ''' History is enabled by default for every new instance unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Returns this same object, so callers that go through IHasAuditableEntity read and
            ' write the audit fields on the entity itself.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Overridable navigation properties, so Entity Framework can override them in lazy-loading
    ''' proxies.
    ''' </summary>
    Public Overridable Property RndvScPa As RndvScPa
    Public Overridable Property RndvDc As RndvDc

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
