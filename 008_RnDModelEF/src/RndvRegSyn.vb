' Link entity joining an RndvReg and an RndvSyn through the composite key REG and SY, with
' navigation properties to both ends. It is auditable: its attributes name RndvSynHs as the
' history table and RndvSynHsDetails for detail rows, and the IAuditable members carry the action
' and sequence values.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvSynHs))>
<HistoryDetails(GetType(RndvSynHsDetails))>
Public Class RndvRegSyn
    Inherits Model.EF.BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    <EntityKey(1)> Public Property REG As Decimal
    <EntityKey(2)> Public Property SY As Decimal

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' After WHAT equals the Create description, no later value replaces it.
            If mWHAT <> GetDescription(Global.RnD.Common.Enums.What.Create) Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Overridable, so Entity Framework can override these navigation properties in proxies for
    ''' lazy loading.
    ''' </summary>
    Overridable Property RndvSyn As RndvSyn

    Overridable Property RndvReg As RndvReg

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
