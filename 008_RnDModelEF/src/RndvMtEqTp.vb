' Maps an equipment type used by an RndvMt version, ordered by SEQ. The entity audits itself into
' RndvMtHs, but it names no details type, so it has no per-property detail class here. WHAT
' latches on the RndvMt description, and history is on by default.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes


''' <summary>
''' Only HistoryTable is given here. The siblings also give HistoryDetails.
''' </summary>
<HistoryTable(GetType(RndvMtHs))>
Public Class RndvMtEqTp
  Inherits BaseEntity
  Implements IEntity
  Implements IAuditable
  Implements IHasAuditableEntity
  Public Sub New()
    Me.EnableHistory = True
  End Sub

  <EntityKey(1)>
  Public Property MT As Decimal
  <EntityKey(2)>
  Public Property VERSION As Decimal
  ''' <summary>
  ''' SEQ comes before EQ_TP in the key, so the same equipment type can appear at several sequence
  ''' positions.
  ''' </summary>
  <EntityKey(3)>
  Public Property SEQ As Decimal
  <EntityKey(4)>
  Public Property EQ_TP As Decimal

  Private _mWHAT As String
  Private Property mWHAT As String
    Get
      Return _mWHAT
    End Get
    Set(ByVal value As String)
      _mWHAT = value
    End Set
  End Property
  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(ByVal value As String)
      ' After WHAT holds the RndvMt description, later assignments leave it unchanged.
      If mWHAT <> GetDescription(RnD.Common.Enums.What.RndvMt) Then
        mWHAT = value
      End If
    End Set
  End Property
  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

  Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
  Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

  Public Overridable Property RndvMt As RndvMt
  Public Overridable Property RndvEqTp As RndvEqTp

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
