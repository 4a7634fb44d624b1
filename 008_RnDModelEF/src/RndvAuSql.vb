' Maps the SQL text stored for an AU and VERSION and makes it auditable. Its attributes send
' history to RndvAuHs header rows and RndvAuSqlHsDetails value rows, and AuditableEntity returns
' the entity itself. RndvAu navigates back to the parent.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
<HistoryTable(GetType(RndvAuHs))>
<HistoryDetails(GetType(RndvAuSqlHsDetails))>
Public Class RndvAuSql
    Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity, IEntityWithSQLValue

    <EntityKey(1)>
    Public Property AU() As Decimal

    <EntityKey(2)>
    Public Property VERSION() As Decimal
    Public Property SQLTEXT() As String Implements IEntityWithSQLValue.SQLTEXT

    Private Property mWHAT As String
    <IgnoreChanges>
    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once the stored value equals the description of What.SQLVALUE, later assignments are
            ' ignored, so that marker cannot be overwritten; any other stored value can still be
            ' replaced.
            If mWHAT <> RnD.Common.Enums.What.SQLVALUE.GetDescription Then mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' Not mapped to a column and true by default, so history stays on unless a caller turns it
    ''' off.
    ''' </summary>
    <NotMapped>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    <NotMapped>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvAu() As RndvAu

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function

End Class
