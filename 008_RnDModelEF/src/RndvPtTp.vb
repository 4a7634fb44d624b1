' Entity holding a value with its unit, plus upfront and overdue allowances with their own units,
' for one row keyed by PT, VERSION and PTCOLUMN. It is auditable: the HistoryTable attribute names
' RndvPtHs, the IAuditable members carry the action and sequence values, and the entity returns
' itself as its auditable entity.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvPtHs))>
Public Class RndvPtTp
    Inherits Model.EF.BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    <EntityKey(1)> Public Property PT As Decimal
    <EntityKey(2)> Public Property VERSION As Decimal
    <EntityKey(3)> Public Property PTCOLUMN As Decimal
    Public Property TP As Decimal?
    Public Property TP_UNIT As String

    Public Property ALLOW_UPFRONT As Decimal?
    Public Property ALLOW_UPFRONT_UNIT As String

    Public Property ALLOW_OVERDUE As Decimal?
    Public Property ALLOW_OVERDUE_UNIT As String

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the Create description, later assignments are ignored, so an entity
            ' marked as created keeps that action when other code assigns a different one.
            If mWHAT <> GetDescription(Global.RnD.Common.Enums.What.Create) Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History is on by default; setting this to False turns it off for this instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
End Class
