' Describes one audit entry under a five-part Decimal key, carrying who acted, what was done,
' when, why and further details through the standard audit interface. ToString defers to
' RnDConnection.GetStringFunction with the whole instance.
Imports RnD.Model.EF.Attributes

Public Class RndvScPaHs
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.History.IStandardAuditEntity
    <EntityKey(1)>
    Public Property SC() As Decimal

    <EntityKey(2)>
    Public Property PG() As Decimal

    <EntityKey(3)>
    Public Property PGNODE() As Decimal

    <EntityKey(4)>
    Public Property PA() As Decimal

    <EntityKey(5)>
    Public Property PANODE() As Decimal

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    Public Property WHO As Decimal Implements RnD.Common.History.IStandardAuditEntity.WHO

    Public Property WHO_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT As String Implements RnD.Common.History.IStandardAuditEntity.WHAT

    Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHAT_DESCRIPTION

    ''' <summary>
    ''' DateTimeOffset keeps the offset together with the logged time.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements RnD.Common.History.IStandardAuditEntity.LOGDATE

    Public Property WHY As String Implements RnD.Common.History.IStandardAuditEntity.WHY

    ''' <summary>
    ''' TR_SEQ and EV_SEQ name IAuditEntity directly, unqualified, rather than going through
    ''' IStandardAuditEntity like the other audit members.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ

    Public Property DETAILS As String Implements RnD.Common.History.IStandardAuditEntity.DETAILS

    ''' <summary>
    ''' The only nullable value here, so an entry may carry no language id at all.
    ''' </summary>
    Public Property LANG_ID As Nullable(Of Decimal) Implements RnD.Common.History.IStandardAuditEntity.LANG_ID

End Class
