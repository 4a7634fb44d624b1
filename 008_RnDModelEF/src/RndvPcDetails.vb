' Entity for a detail row holding a quantity and price, keyed by PC and SEQ, that carries audit
' fields and names RndvPcHs as its history table and RndvPc as its parent through attributes. The
' WHAT audit field locks once it holds the What_Attr_Spec description. AuditableEntity hands back
' the row itself for auditing, and ToString defers to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvPcHs))> <ParentEntityType(GetType(RndvPc))>
Public Class RndvPcDetails : Inherits BaseEntity : Implements IEventRules : Implements IEntity : Implements IAuditable : Implements IHasAuditableEntity

    <EntityKey(1)> Public Property PC As Decimal
    Public Property QUANTITY As Decimal?
    Public Property PRICE As Decimal?
    <EntityKey(4)> Public Property SEQ As Decimal
    Private Property mWHAT As String 'WHAT
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT equals the What_Attr_Spec description, every later assignment is silently
            ' ignored, so that value sticks for the object's lifetime.
            If Not mWHAT = GetDescription(RnD.Common.Enums.What.What_Attr_Spec) Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION 'WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ 'TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ 'EV_SEQ


    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory 'Used to disable history when needed.
    <NotMapped()>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The row is its own auditable record, so auditing code reads these same audit fields.
            Return Me
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
