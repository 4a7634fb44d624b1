' Maps one SQL text attached to a cell of an RndvMt version, and records its changes in history.
' MT, VERSION and CELL form the key, and RndvMtCell links back to the owning cell. The entity
' fills the same audit fields as its siblings, and the attributes name RndvMtHs as the history
' table. RndvMtCellSqlHsDetails is the class below that holds the old and new values of each
' changed property.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' These attributes choose the header history type and a details type that belongs only to this
''' entity.
''' </summary>
<HistoryTable(GetType(RndvMtHs))>
<HistoryDetails(GetType(RndvMtCellSqlHsDetails))>
Public Class RndvMtCellSql
  Inherits BaseEntity
  Implements IEntity
  Implements IAuditable
  Implements IHasAuditableEntity
  Implements IEntityWithSQLValue

  ''' <summary>
  ''' History is switched on for each new instance, so callers must clear EnableHistory to skip
  ''' auditing.
  ''' </summary>
  Public Sub New()
    Me.EnableHistory = True
  End Sub

  ''' <summary>
  ''' EntityKey numbers fix the key order as MT, VERSION, then CELL.
  ''' </summary>
  <EntityKey(1)>
  Public Property MT As Decimal
  <EntityKey(2)>
  Public Property VERSION As Decimal
  <EntityKey(3)>
  Public Property CELL As Decimal
  Public Property SQLTEXT As String Implements IEntityWithSQLValue.SQLTEXT

  Private _mWHAT As String
  Private Property mWHAT As String
    Get
      Return _mWHAT
    End Get
    Set(ByVal value As String)
      _mWHAT = value
    End Set
  End Property
  ''' <summary>
  ''' Once WHAT holds the description of What.RndvMt, it latches. Later assignments are dropped, so
  ''' a child save cannot replace the parent-level label.
  ''' </summary>
  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(ByVal value As String)
      If mWHAT <> GetDescription(RnD.Common.Enums.What.RndvMt) Then
        mWHAT = value
      End If
    End Set
  End Property
  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

  Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
  ''' <summary>
  ''' The entity audits itself rather than pointing to a separate auditable object.
  ''' </summary>
  Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

  Public Overridable Property RndvMtCell As RndvMtCell

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class

''' <summary>
''' Each row stores one property change of an RndvMtCellSql. It is tied to the entity by the same
''' three key parts and to its audit event by TR_SEQ and EV_SEQ.
''' </summary>
Public Class RndvMtCellSqlHsDetails
  Inherits BaseEntity
  Implements IEntity
  Implements IExtendedAuditEntity

  Public Sub New()
  End Sub

  <EntityKey(1)>
  Public Property MT As Decimal
  <EntityKey(2)>
  Public Property VERSION As Decimal
  <EntityKey(3)>
  Public Property CELL As Decimal
  Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
  ''' <summary>
  ''' The brackets escape the reserved word Property so it can be used as a name.
  ''' </summary>
  Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
  Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
