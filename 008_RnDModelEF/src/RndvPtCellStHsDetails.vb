Imports RnD.Common
Imports RnD.Model.EF.Attributes

''' <summary>
''' Holds one history detail row for a cell sample-type entry, keyed only by the five cell-position
''' columns. Each row records one property change as name, old and new string values, tied to a
''' transaction and event sequence. Text output comes from the shared RnDConnection formatter.
''' </summary>
Public Class RndvPtCellStHsDetails
  Inherits BaseEntity
  Implements IEntity, Common.History.IExtendedAuditEntity
  <EntityKey(1)> Public Property PT As Decimal
  <EntityKey(2)> Public Property VERSION As Decimal
  <EntityKey(3)> Public Property PTROW As Decimal
  <EntityKey(4)> Public Property PTCOLUMN As Decimal
  <EntityKey(5)> Public Property SEQ As Decimal
  Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
  ''' <summary>
  ''' Brackets escape the Visual Basic keyword Property.
  ''' </summary>
  Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
  Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
