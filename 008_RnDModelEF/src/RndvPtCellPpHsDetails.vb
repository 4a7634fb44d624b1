' Holds one history detail row recording how a single property of a cell entry changed, with its
' old and new values kept as strings. The row is identified by twelve key columns whose EntityKey
' order runs from the cell position through the context keys, and it is linked to its transaction
' and event through the audit sequence numbers.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvPtCellPpHsDetails
  Inherits BaseEntity
  Implements IEntity, Common.History.IExtendedAuditEntity
  ''' <summary>
  ''' EntityKey numbers fix the order of the composite key, so reordering or renumbering them
  ''' changes how rows are matched.
  ''' </summary>
  <EntityKey(1)> Public Property PT As Decimal
  <EntityKey(2)> Public Property VERSION As Decimal
  <EntityKey(3)> Public Property PTROW As Decimal
  <EntityKey(4)> Public Property PTCOLUMN As Decimal
  <EntityKey(5)> Public Property SEQ As Decimal
  <EntityKey(6)> Public Property PP As Decimal
  <EntityKey(7)> Public Property CONTEXT As Decimal
  <EntityKey(8)> Public Property CONTEXT_KEY1 As String
  <EntityKey(9)> Public Property CONTEXT_KEY2 As String
  <EntityKey(10)> Public Property CONTEXT_KEY3 As String
  <EntityKey(11)> Public Property CONTEXT_KEY4 As String
  <EntityKey(12)> Public Property CONTEXT_KEY5 As String
  Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
  ''' <summary>
  ''' The brackets are needed because Property is a Visual Basic keyword.
  ''' </summary>
  Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
  Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

  ''' <summary>
  ''' The display text comes from the shared RnDConnection formatter rather than being built here.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
