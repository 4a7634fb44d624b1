Imports RnD.Common
Imports RnD.Model.EF.Attributes

''' <summary>
''' Holds one history detail row for an attribute entry of a cell sample type. It is keyed by the
''' cell position plus AU and AUSEQ. Each row stores one changed property's name with its old and
''' new string values, tied to a transaction and event sequence.
''' </summary>
Public Class RndvPtCellStAuHsDetails
  Inherits BaseEntity
  Implements IEntity, Common.History.IExtendedAuditEntity
  <EntityKey(1)> Public Property PT As Decimal
  <EntityKey(2)> Public Property VERSION As Decimal
  <EntityKey(3)> Public Property PTROW As Decimal
  <EntityKey(4)> Public Property PTCOLUMN As Decimal
  <EntityKey(5)> Public Property SEQ As Decimal
  ''' <summary>
  ''' AU together with AUSEQ tells apart rows for the same attribute at different sequence positions
  ''' within one cell entry.
  ''' </summary>
  <EntityKey(6)> Public Property AU As Decimal
  <EntityKey(7)> Public Property AUSEQ As Decimal
  ''' <summary>
  ''' TR_SEQ and EV_SEQ link this detail to its transaction and event.
  ''' </summary>
  Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
  Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
  Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
